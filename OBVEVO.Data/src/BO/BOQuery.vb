Namespace BO

    ''' <summary>
    ''' The statements and single values the BOs run beside their TableAdapters, with the
    ''' adapters' parameter handling (@p0, @p1 … in order), on DB.g_Connection, the given
    ''' connection or the transaction's one.
    ''' </summary>
    Friend NotInheritable Class BOQuery
        Inherits TableAdapterBase

        Public Sub New(Optional ByVal transaction As IDbTransaction = Nothing, Optional ByVal connection As IDbConnection = Nothing)
            MyBase.New(Nothing, Nothing)
            Me.Transaction = transaction
            Me.Connection = connection
        End Sub

        ''' <summary>Adds the rows a select finds to the table.</summary>
        Public Function Fill(ByVal table As DataTable, ByVal text As String, ByVal ParamArray values As Object()) As Integer
            Return FillText(table, text, values)
        End Function

        Public Function Run(ByVal text As String, ByVal ParamArray values As Object()) As Integer
            Return Execute(text, values)
        End Function

        ''' <summary>The first value a query finds; Nothing for none or NULL.</summary>
        Public Function Value(ByVal text As String, ByVal ParamArray values As Object()) As Object
            Return Scalar(text, values)
        End Function

        ''' <summary>
        ''' Runs work in the given transaction, or in one of its own on DB.g_Connection that is
        ''' committed when the work ends and rolled back when it fails.
        ''' </summary>
        Public Shared Sub InTransaction(ByVal transaction As IDbTransaction, ByVal work As Action(Of IDbTransaction))
            If transaction IsNot Nothing Then
                work(transaction)
                Return
            End If
            Dim own As IDbTransaction = DB.g_Connection.BeginTransaction(IsolationLevel.ReadCommitted)
            Try
                work(own)
                own.Commit()
            Catch
                own.Rollback()
                Throw
            End Try
        End Sub

    End Class

End Namespace
