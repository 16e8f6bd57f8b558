Imports OBVEVO.Data.ManagerProcedureDSTableAdapters

Namespace BO

    ''' <summary>The procedures of the managers (ManagerProcedure rows): reading, creating, saving.</summary>
    Public NotInheritable Class ManagerProcedureBO

        Private Sub New()
        End Sub

        Private Shared Function Adapter(ByVal transaction As IDbTransaction, Optional ByVal connection As IDbConnection = Nothing) As ManagerProcedureTableAdapter
            Return New ManagerProcedureTableAdapter() With {.Transaction = transaction, .Connection = connection}
        End Function

        Public Shared Function GetByManProcId(ByVal manProcId As Guid) As ManagerProcedureDS
            Return GetByManProcId(manProcId, CType(Nothing, IDbTransaction))
        End Function

        Public Shared Function GetByManProcId(ByVal manProcId As Guid, ByVal transaction As IDbTransaction) As ManagerProcedureDS
            Dim result As New ManagerProcedureDS()
            Adapter(transaction).FillByManProcId(result.ManagerProcedure, manProcId)
            Return result
        End Function

        Public Shared Function GetByManProcId(ByVal manProcId As Guid, ByVal connection As IDbConnection) As ManagerProcedureDS
            Dim result As New ManagerProcedureDS()
            Adapter(Nothing, connection).FillByManProcId(result.ManagerProcedure, manProcId)
            Return result
        End Function

        ''' <summary>The procedure of one manager, procedure type and debtor.</summary>
        Public Shared Function GetById(ByVal managerId As Guid, ByVal procedureId As Guid, ByVal deptorId As Guid) As ManagerProcedureDS
            Dim result As New ManagerProcedureDS()
            Adapter(Nothing).FillById(result.ManagerProcedure, managerId, procedureId, deptorId)
            Return result
        End Function

        Public Shared Function GetAll() As ManagerProcedureDS
            Return GetAll(True, Nothing)
        End Function

        Public Shared Function GetAll(ByVal connection As IDbConnection) As ManagerProcedureDS
            Return GetAll(True, connection)
        End Function

        Public Shared Function GetAll(ByVal showClosed As Boolean) As ManagerProcedureDS
            Return GetAll(showClosed, Nothing)
        End Function

        ''' <summary>All procedures, or only those not closed.</summary>
        Public Shared Function GetAll(ByVal showClosed As Boolean, ByVal connection As IDbConnection) As ManagerProcedureDS
            Dim result As New ManagerProcedureDS()
            Adapter(Nothing, connection).Fill(result.ManagerProcedure, showClosed)
            Return result
        End Function

        Public Shared Function GetByManagerId(ByVal managerId As Guid, Optional ByVal showClosed As Boolean = True, Optional ByVal connection As IDbConnection = Nothing) As ManagerProcedureDS
            Dim result As New ManagerProcedureDS()
            Adapter(Nothing, connection).FillByManagerId(result.ManagerProcedure, managerId, showClosed)
            Return result
        End Function

        Public Shared Function GetByDeptorId(ByVal deptorId As Guid, Optional ByVal showClosed As Boolean = True, Optional ByVal transaction As IDbTransaction = Nothing) As ManagerProcedureDS
            Dim result As New ManagerProcedureDS()
            Adapter(transaction).FillByDeptorId(result.ManagerProcedure, deptorId, showClosed)
            Return result
        End Function

        ''' <summary>A new procedure row of the data set (not yet added): new id, open, not closed.</summary>
        Public Shared Function NewManagerProcedureRow(ByVal ds As ManagerProcedureDS) As ManagerProcedureDS.ManagerProcedureRow
            Dim row As ManagerProcedureDS.ManagerProcedureRow = ds.ManagerProcedure.NewManagerProcedureRow()
            row.manproc_id = Guid.NewGuid()
            row.closed = False
            Return row
        End Function

        ''' <summary>
        ''' Saves the new procedure of the data set (its first row; one without an id gets one)
        ''' and returns its id. The user who creates it is handed on by the callers in the form
        ''' they keep it; the procedure row holds no author.
        ''' </summary>
        Public Shared Function Create(ByVal ds As ManagerProcedureDS, ByVal user As Object, Optional ByVal transaction As IDbTransaction = Nothing) As Guid
            Dim row As ManagerProcedureDS.ManagerProcedureRow = ds.ManagerProcedure(0)
            If row.RowState = DataRowState.Detached Then ds.ManagerProcedure.AddManagerProcedureRow(row)
            If row.manproc_id = Guid.Empty Then row.manproc_id = Guid.NewGuid()
            Update(ds, transaction)
            Return row.manproc_id
        End Function

        ''' <summary>Writes the changed procedure rows.</summary>
        Public Shared Sub Update(ByVal ds As ManagerProcedureDS, Optional ByVal transaction As IDbTransaction = Nothing)
            Adapter(transaction).Update(ds.ManagerProcedure)
        End Sub

        ''' <summary>The system procedure type a type stands for: its parent, or the type itself.</summary>
        Public Shared Function DefineParentId(ByVal procedureId As Guid) As Guid
            Dim parent As Object = Adapter(Nothing).GetProcedureTypeParentId(procedureId)
            Return If(parent Is Nothing, procedureId, DirectCast(parent, Guid))
        End Function

        ''' <summary>A column of a row as text (dates as dd.MM.yyyy), or the given text when it is empty.</summary>
        Public Shared Function CheckDBNull(ByVal row As DataRow, ByVal column As String, ByVal defaultValue As String) As String
            If row Is Nothing OrElse row.IsNull(column) Then Return defaultValue
            Dim value As Object = row(column)
            Dim text As String = If(TypeOf value Is Date, DirectCast(value, Date).ToString("dd.MM.yyyy"), value.ToString())
            Return If(String.IsNullOrEmpty(text.Trim()), defaultValue, text)
        End Function

    End Class

End Namespace
