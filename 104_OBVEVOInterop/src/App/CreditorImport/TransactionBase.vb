' Base for the import transactions. The constructor opens a ReadCommitted transaction on the given
' connection, a subclass writes its data in DoCommit, and Commit then commits the transaction or,
' if that fails, rolls it back. Subclasses work through the protected _transaction, which Commit
' clears on both paths.
Imports OBVEVO.Common
Imports OBVEVO.Common.CS.BLL
Imports OBVEVO.Data
Imports System.Data

Namespace App.CreditorImport
Friend MustInherit Class TransactionBase
    Implements ITransaction

    Friend _connection As IDbConnection
    Friend _transaction As IDbTransaction = Nothing

    Protected MustOverride Sub DoCommit()

    Private Shared _Log As log4net.ILog = log4net.LogManager.GetLogger(GetType(TransactionBase))

    Sub New(connection As IDbConnection)
        _connection = connection
        StartTransaction()
    End Sub

    Public Function StartTransaction() As CS.BLL.ITransaction Implements CS.BLL.ITransaction.StartTransaction
        'Начало транзакции
        _transaction = _connection.BeginTransaction(IsolationLevel.ReadCommitted)
        Return Me
    End Function

    ''' <summary>
    ''' Throws and catches an exception only so that the log entry carries a stack trace; execution
    ''' then continues normally.
    ''' </summary>
    Private Sub CheckTransaction()
        If _transaction Is Nothing Then
            Try
                Throw New Exception()
            Catch ex As Exception
                _Log.Error("transaction is null!", ex)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Errors are shown in an error box and not rethrown, so the caller gets no failure signal.
    ''' After a failure, the transaction is rolled back and _transaction is cleared.
    ''' </summary>
    Public Sub Commit() Implements CS.BLL.ITransaction.Commit
        Try
            CheckTransaction()
            DoCommit()
            ' The Connection check skips committing when the transaction no longer has a
            ' connection.
            If (Not _transaction Is Nothing AndAlso Not _transaction.Connection Is Nothing) Then _transaction.Commit()
            _transaction = Nothing
        Catch ex As Exception
            Try
                If (Not _transaction Is Nothing AndAlso Not _transaction.Connection Is Nothing) Then _transaction.Rollback()
            Catch rollbackEx As Exception
                _Log.Error(rollbackEx.Message, rollbackEx)
            End Try
            _transaction = Nothing
            Alert.ShowErrorBox(ex, Nothing)
        End Try

    End Sub

    ''' <summary>
    ''' Unlike Commit, this does not catch errors, so a failure in the rollback reaches the caller.
    ''' </summary>
    Public Sub Rollback() Implements CS.BLL.ITransaction.Rollback
        CheckTransaction()
        _transaction.Rollback()
    End Sub

    Public ReadOnly Property Warnings() As System.Collections.IEnumerable Implements CS.BLL.ITransaction.Warnings
        Get
            Return Nothing
        End Get
    End Property

End Class
End Namespace
