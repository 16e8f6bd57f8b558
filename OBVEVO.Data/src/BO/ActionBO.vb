Imports OBVEVO.Data.ActionDSTableAdapters

Namespace BO

    ''' <summary>The actions of the procedure types (ActionList): the measures the plan of a procedure holds.</summary>
    Public NotInheritable Class ActionBO

        Private Sub New()
        End Sub

        Private Shared Function Read(ByVal transaction As IDbTransaction, ByVal condition As String, ByVal ParamArray values As Object()) As ActionDS
            Dim result As New ActionDS()
            Call New ActionTableAdapter() With {.Transaction = transaction}.FillWhere2(result.Action, condition, values)
            Return result
        End Function

        Public Shared Function GetById(ByVal actionId As Guid, Optional ByVal connection As IDbConnection = Nothing) As ActionDS
            Dim result As New ActionDS()
            Call New ActionTableAdapter() With {.Connection = connection}.FillWhere2(result.Action, "A.action_id = @p0", actionId)
            Return result
        End Function

        ''' <summary>The actions of a procedure type, by priority.</summary>
        Public Shared Function GetByProcedureId(ByVal procedureId As Guid, Optional ByVal transaction As IDbTransaction = Nothing) As ActionDS
            Return Read(transaction, "A.procedure_id = @p0", procedureId)
        End Function

        Public Shared Function GetByProcedureIdAndPriority(ByVal procedureId As Guid, ByVal priority As Integer) As ActionDS
            Return Read(Nothing, "A.procedure_id = @p0 AND A.priority = @p1", procedureId, priority)
        End Function

        ''' <summary>A new action row of the data set (not yet added): new id, made by the user, today.</summary>
        Public Shared Function NewContactRow(ByVal ds As ActionDS) As ActionDS.ActionRow
            Dim row As ActionDS.ActionRow = ds.Action.NewActionRow()
            row.action_id = Guid.NewGuid()
            row.custom = True
            row.c_date = Date.Today
            Return row
        End Function

        Public Shared Function Create(ByVal ds As ActionDS) As Guid
            Return SaveNew(New ActionTableAdapter(), ds.Action, "action_id")
        End Function

        Public Shared Sub Update(ByVal ds As ActionDS)
            Call New ActionTableAdapter().Update(ds.Action)
        End Sub

        ''' <summary>Deletes an action with its documents and its states in the procedures.</summary>
        Public Shared Sub Delete(ByVal actionId As Guid)
            Dim query As New BOQuery()
            For Each table As String In {"ActionDocument", "ActionStatus", "ActionList"}
                query.Run("DELETE FROM " & table & " WHERE action_id = @p0", actionId)
            Next
        End Sub

    End Class

End Namespace
