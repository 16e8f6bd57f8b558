Namespace ViewMngProcActionDSTableAdapters

    ''' <summary>
    ''' Reads the actions of a procedure as the action forms show them: the action's deadline rule
    ''' (ActionList: the templates of the procedure's type and the procedure's own actions) with
    ''' the procedure's state of it (ActionStatus).
    ''' </summary>
    Public Class ViewMngProcActionTableAdapter
        Inherits TableAdapterBase

        Private Const SelectText As String =
            "SELECT A.action_id, A.deadline AS a_deadline, A.deadline_desc AS a_deadline_desc, A.from_date AS a_from_date, " &
            "A.preposition_of_time AS a_preposition_of_time, A.skip_months AS a_skip_months, A.skip_days AS a_skip_days, A.work_days AS a_work_days, " &
            "S.deadline_modified AS a_deadline_modified, S.done_action AS a_done, S.done_date AS a_done_date, S.is_hided AS a_is_hided, S.planned_date AS a_planned_date " &
            "FROM ActionList AS A LEFT JOIN ActionStatus AS S ON S.action_id = A.action_id AND S.manproc_id = @p0 " &
            "WHERE (A.manproc_id = @p0 OR (A.manproc_id IS NULL AND A.procedure_id IN (@p1, @p2)))"

        Public Sub New()
            MyBase.New("ActionStatus", SelectText)
        End Sub

        ''' <summary>The actions of a procedure (of the type procedureId, made from the system type systemProcedureId).</summary>
        Public Function FillByManProcId(ByVal table As ViewMngProcActionDS.ViewMngProcActionDataTable, ByVal manProcId As Guid, ByVal procedureId As Guid, ByVal systemProcedureId As Guid) As Integer
            Return FillText(table, SelectText & " ORDER BY A.priority", manProcId, procedureId, systemProcedureId)
        End Function

        Public Function FillByActionId(ByVal table As ViewMngProcActionDS.ViewMngProcActionDataTable, ByVal manProcId As Guid, ByVal procedureId As Guid, ByVal systemProcedureId As Guid, ByVal actionId As Guid) As Integer
            Return FillText(table, SelectText & " AND A.action_id = @p3", manProcId, procedureId, systemProcedureId, actionId)
        End Function

    End Class

End Namespace
