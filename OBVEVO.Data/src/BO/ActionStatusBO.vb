Imports OBVEVO.Data.ActionStatusDSTableAdapters

Namespace BO

    ''' <summary>The state of the actions in the procedures (ActionStatus): the planned date and whether it is done.</summary>
    Public NotInheritable Class ActionStatusBO

        Private Sub New()
        End Sub

        Private Shared Function Read(ByVal manProcId As Guid, ByVal actionId As Guid?, ByVal connection As IDbConnection, Optional ByVal transaction As IDbTransaction = Nothing) As ActionStatusDS
            Dim result As New ActionStatusDS()
            Call New ActionStatusTableAdapter() With {.Connection = connection, .Transaction = transaction}.FillByManProcId(result.ActionStatus, manProcId, actionId)
            Return result
        End Function

        Public Shared Function GetByID(ByVal manProcId As Guid, ByVal actionId As Guid, Optional ByVal connection As IDbConnection = Nothing) As ActionStatusDS
            Return Read(manProcId, actionId, connection)
        End Function

        ''' <summary>The states of all actions of a procedure.</summary>
        Public Shared Function GetByProcedure(ByVal manProcId As Guid, Optional ByVal connection As IDbConnection = Nothing) As ActionStatusDS
            Return Read(manProcId, Nothing, connection)
        End Function

        Public Shared Sub Update(ByVal ds As ActionStatusDS)
            Call New ActionStatusTableAdapter().Update(ds.ActionStatus)
        End Sub

        Public Shared Sub Delete(ByVal manProcId As Guid, ByVal actionId As Guid)
            Call New ActionStatusTableAdapter().Delete(manProcId, actionId)
        End Sub

        ''' <summary>Marks an action of a procedure done (on the day) or not, making its state when it has none.</summary>
        Public Shared Sub ChangeToDoneAction(ByVal manProcId As Guid, ByVal actionId As Guid, ByVal done As Boolean, ByVal doneDate As Date)
            Dim ds As ActionStatusDS = GetByID(manProcId, actionId)
            Dim row As ActionStatusDS.ActionStatusRow = ds.ActionStatus.FirstOrDefault()
            If row Is Nothing Then
                row = ds.ActionStatus.NewActionStatusRow()
                row.manproc_id = manProcId
                row.action_id = actionId
                ds.ActionStatus.AddActionStatusRow(row)
            End If
            row.done_action = done
            If done Then row.done_date = doneDate Else row.Setdone_dateNull()
            Update(ds)
        End Sub

        ''' <summary>Gives a procedure a state, not done, for each action of its type, planned as the action's rule dates it.</summary>
        Public Shared Sub InsertActionStatuses(ByVal transaction As IDbTransaction, ByVal actions As ActionDS, ByVal manProcId As Guid)
            Dim procedure As ManagerProcedureDS.ManagerProcedureRow = ManagerProcedureBO.GetByManProcId(manProcId, transaction).ManagerProcedure.FirstOrDefault()
            Dim ds As ActionStatusDS = Read(manProcId, Nothing, Nothing, transaction)
            For Each action As ActionDS.ActionRow In actions.Action
                If ds.ActionStatus.Any(Function(s) s.action_id = action.action_id) Then Continue For
                Dim row As ActionStatusDS.ActionStatusRow = ds.ActionStatus.NewActionStatusRow()
                row.manproc_id = manProcId
                row.action_id = action.action_id
                row.done_action = False
                row.is_hided = False
                If procedure IsNot Nothing Then
                    Dim planned As Date = AppointmentBO.CalculateAppointmentDateByAction(procedure, action, Date.MinValue)
                    If planned.Year > 1900 Then row.planned_date = planned
                End If
                ds.ActionStatus.AddActionStatusRow(row)
            Next
            Call New ActionStatusTableAdapter() With {.Transaction = transaction}.Update(ds.ActionStatus)
        End Sub

    End Class

End Namespace
