Imports OBVEVO.Data.ProcedureDSTableAdapters

Namespace BO

    ''' <summary>
    ''' The procedure types (ProcedureList): the system ones of DBCommon.ManagerProcedureType and
    ''' the user-defined templates made from them (custom, parent_id = the system type).
    ''' </summary>
    Public NotInheritable Class ProcedureBO

        ''' <summary>The procedure types of the earlier law, kept for old data only.</summary>
        Private Shared ReadOnly OldTypes As Guid() = {
            DBCommon.GetGuid(DBCommon.ManagerProcedureType.Observation),
            DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedings),
            DBCommon.GetGuid(DBCommon.ManagerProcedureType.ExternalManagement),
            DBCommon.GetGuid(DBCommon.ManagerProcedureType.AbsentDebtor)}

        Private Sub New()
        End Sub

        Private Shared Function Adapter(Optional ByVal transaction As IDbTransaction = Nothing, Optional ByVal connection As IDbConnection = Nothing) As ProcedureTableAdapter
            Return New ProcedureTableAdapter() With {.Transaction = transaction, .Connection = connection}
        End Function

        Public Shared Function GetById(ByVal procedureId As Guid, Optional ByVal transaction As IDbTransaction = Nothing, Optional ByVal connection As IDbConnection = Nothing) As ProcedureDS
            Dim result As New ProcedureDS()
            Adapter(transaction, connection).FillById(result.Procedure, procedureId)
            Return result
        End Function

        Public Shared Function GetAll() As ProcedureDS
            Dim result As New ProcedureDS()
            Adapter().Fill(result.Procedure)
            Return result
        End Function

        ''' <summary>The types a procedure can be created with: all but those of the earlier law.</summary>
        Public Shared Function GetAllExceptOld() As ProcedureDS
            Dim result As New ProcedureDS()
            Adapter().FillExcept(result.Procedure, OldTypes)
            Return result
        End Function

        ''' <summary>The types a new procedure is created with, as the creation page lists them (id, name, short name).</summary>
        Public Shared Function GetProceduresType() As List(Of Object)
            Return GetAllExceptOld().Procedure.Select(Function(row) CObj(New With {
                .id = row.procedure_id.ToString(),
                .name = GetName(row),
                .shortname = If(row.IsshortnameNull(), String.Empty, row.shortname)})).ToList()
        End Function

        ''' <summary>The name a type is shown by: its readable name, else its name.</summary>
        Public Shared Function GetProcedureName(ByVal procedureId As Guid, Optional ByVal transaction As IDbTransaction = Nothing) As String
            Dim ds As ProcedureDS = GetById(procedureId, transaction)
            Return If(ds.Procedure.Count = 0, String.Empty, GetName(ds.Procedure(0)))
        End Function

        Private Shared Function GetName(ByVal row As ProcedureDS.ProcedureRow) As String
            If Not row.IsreadablenameNull() AndAlso row.readablename.Trim() <> "" Then Return row.readablename
            Return If(row.IsnameNull(), String.Empty, row.name)
        End Function

        ''' <summary>The system type a type stands for: its parent, or the type itself.</summary>
        Public Shared Function GetSystemProcedureIdById(ByVal procedureId As Guid) As Guid
            Dim ds As ProcedureDS = GetById(procedureId)
            If ds.Procedure.Count = 0 OrElse ds.Procedure(0).Isparent_idNull() Then Return procedureId
            Return ds.Procedure(0).parent_id
        End Function

        ''' <summary>A new type row of the data set (not yet added) with a new id.</summary>
        Public Shared Function NewProcedureRow(ByVal ds As ProcedureDS) As ProcedureDS.ProcedureRow
            Dim row As ProcedureDS.ProcedureRow = ds.Procedure.NewProcedureRow()
            row.procedure_id = Guid.NewGuid()
            Return row
        End Function

        Public Shared Sub Update(ByVal ds As ProcedureDS, Optional ByVal transaction As IDbTransaction = Nothing)
            Adapter(transaction).Update(ds.Procedure)
        End Sub

        ''' <summary>
        ''' Creates a user-defined template of a type: the parent's row under the given readable
        ''' and short names, marked custom and pointing at the parent's system type.
        ''' </summary>
        Public Shared Function Clone(ByVal parentId As Guid, ByVal fullName As String, ByVal shortName As String) As Guid
            Dim parent As ProcedureDS.ProcedureRow = GetById(parentId).Procedure(0)
            Dim ds As New ProcedureDS()
            Dim row As ProcedureDS.ProcedureRow = NewProcedureRow(ds)
            For Each column As DataColumn In ds.Procedure.Columns
                If column.ColumnName <> ds.Procedure.procedure_idColumn.ColumnName Then row(column) = parent(column.ColumnName)
            Next
            row.parent_id = GetSystemProcedureIdById(parentId)
            row.readablename = fullName.Trim()
            row.shortname = shortName.Trim()
            row.custom = True
            ds.Procedure.AddProcedureRow(row)
            Update(ds)
            Return row.procedure_id
        End Function

        Public Shared Sub Delete(ByVal procedureId As Guid)
            Dim ds As ProcedureDS = GetById(procedureId)
            For Each row As ProcedureDS.ProcedureRow In ds.Procedure.ToList()
                row.Delete()
            Next
            Adapter().Update(ds.Procedure)
        End Sub

    End Class

End Namespace
