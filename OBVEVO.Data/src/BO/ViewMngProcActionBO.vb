Imports OBVEVO.Data.ViewMngProcActionDSTableAdapters

Namespace BO

    ''' <summary>
    ''' The actions of a procedure with their deadlines: none, computed from a date of the
    ''' procedure (from_date, shifted by months and days, before it with "За"), or described in
    ''' words; a deadline the user changed is kept as the action's planned date.
    ''' </summary>
    Public NotInheritable Class ViewMngProcActionBO

        ''' <summary>The kinds of deadline of an action (ActionList.deadline).</summary>
        Public Enum DeadlineValueType
            Empty = 0
            Automatic = 1
            Custom = 2
        End Enum

        ''' <summary>The dates of a procedure a deadline can count from, and how they are named.</summary>
        Private Shared ReadOnly FromDates As New Dictionary(Of String, String) From {
            {"procedure_start", "даты введения процедуры"},
            {"proc_start_resolute", "даты оглашения резолютивной части"},
            {"assigned_manager_date", "даты утверждения управляющего"},
            {"publication_date", "даты публикации сообщения"},
            {"next_session_date", "даты судебного заседания"},
            {"procedure_finish", "даты окончания процедуры"},
            {"assembly_date", "даты собрания кредиторов"}}

        Private Sub New()
        End Sub

        Public Shared Function GetById(ByVal managerId As Guid, ByVal procedureId As Guid, ByVal deptorId As Guid) As ViewMngProcActionDS
            Dim result As New ViewMngProcActionDS()
            Dim manProcId As Guid = ManagerProcedureBO.GetManProcID(managerId, procedureId, deptorId)
            Dim adapter As New ViewMngProcActionTableAdapter()
            adapter.FillByManProcId(result.ViewMngProcAction, manProcId, procedureId, ManagerProcedureBO.DefineParentId(procedureId))
            Return result
        End Function

        Public Shared Function GetOneById(ByVal managerId As Guid, ByVal procedureId As Guid, ByVal deptorId As Guid, ByVal actionId As Guid) As ViewMngProcActionDS
            Dim result As New ViewMngProcActionDS()
            Dim manProcId As Guid = ManagerProcedureBO.GetManProcID(managerId, procedureId, deptorId)
            Dim adapter As New ViewMngProcActionTableAdapter()
            adapter.FillByActionId(result.ViewMngProcAction, manProcId, procedureId, ManagerProcedureBO.DefineParentId(procedureId), actionId)
            Return result
        End Function

        ''' <summary>
        ''' The deadline of the action in the procedure (dd.MM.yyyy): the one the user set when it
        ''' was changed, else the computed one; empty when there is none. description gets the
        ''' deadline described in words.
        ''' </summary>
        Public Shared Function GetActionDeadline(ByVal action As ViewMngProcActionDS.ViewMngProcActionRow, ByVal procedure As ManagerProcedureDS.ManagerProcedureRow, ByRef description As String) As String
            Dim kind As Integer = If(action.Isa_deadlineNull(), DeadlineValueType.Empty, action.a_deadline)
            description = If(kind = DeadlineValueType.Custom AndAlso Not action.Isa_deadline_descNull(), action.a_deadline_desc, Describe(kind, Value(action, "a_preposition_of_time"), Value(action, "a_skip_months"), Value(action, "a_skip_days"), Value(action, "a_work_days"), Value(action, "a_from_date")))
            If Not action.Isa_deadline_modifiedNull() AndAlso action.a_deadline_modified AndAlso Not action.Isa_planned_dateNull() Then
                Return action.a_planned_date.ToString("dd.MM.yyyy")
            End If
            Return GetDeadlineAuto(action, procedure)
        End Function

        ''' <summary>The deadline computed from the procedure's date (dd.MM.yyyy); empty when it cannot be.</summary>
        Public Shared Function GetDeadlineAuto(ByVal action As ViewMngProcActionDS.ViewMngProcActionRow, ByVal procedure As ManagerProcedureDS.ManagerProcedureRow) As String
            If action.Isa_deadlineNull() OrElse action.a_deadline <> DeadlineValueType.Automatic OrElse action.Isa_from_dateNull() Then Return String.Empty
            Dim column As String = action.a_from_date
            If Not procedure.Table.Columns.Contains(column) OrElse procedure.IsNull(column) Then Return String.Empty
            Dim result As Date = ShiftDate(CDate(procedure(column)), If(action.Isa_preposition_of_timeNull(), "", action.a_preposition_of_time),
                If(action.Isa_skip_monthsNull(), 0, action.a_skip_months), If(action.Isa_skip_daysNull(), 0, action.a_skip_days),
                Not action.Isa_work_daysNull() AndAlso action.a_work_days)
            Return result.ToString("dd.MM.yyyy")
        End Function

        ''' <summary>The deadline of an action template described in words.</summary>
        Public Shared Function GetActionDescription(ByVal action As ActionDS.ActionRow) As String
            If action.IsdeadlineNull() Then Return Describe(DeadlineValueType.Empty, Nothing, Nothing, Nothing, Nothing, Nothing)
            If action.deadline = DeadlineValueType.Custom Then Return If(action.Isdeadline_descNull(), String.Empty, action.deadline_desc)
            Return Describe(action.deadline, Value(action, "preposition_of_time"), Value(action, "skip_months"), Value(action, "skip_days"), Value(action, "work_days"), Value(action, "from_date"))
        End Function

        Private Shared Function Value(ByVal row As DataRow, ByVal column As String) As Object
            Return If(row.IsNull(column), Nothing, row(column))
        End Function

        ''' <summary>"За 10 рабочих дней до даты собрания кредиторов", "Не позднее 1 мес. 5 дн. с даты введения процедуры" …</summary>
        Private Shared Function Describe(ByVal kind As Integer, ByVal preposition As Object, ByVal months As Object, ByVal days As Object, ByVal workDays As Object, ByVal fromDate As Object) As String
            If kind <> DeadlineValueType.Automatic OrElse fromDate Is Nothing OrElse Not FromDates.ContainsKey(CStr(fromDate)) Then Return "Не определена"
            Dim before As Boolean = CStr(If(preposition, "")) = "За"
            Dim parts As New List(Of String) From {If(before, "За", If(String.IsNullOrEmpty(CStr(If(preposition, ""))), "Не позднее", CStr(preposition)))}
            If months IsNot Nothing AndAlso Convert.ToInt32(months) > 0 Then parts.Add(Convert.ToInt32(months) & " мес.")
            If days IsNot Nothing AndAlso Convert.ToInt32(days) > 0 Then parts.Add(Convert.ToInt32(days) & If(workDays IsNot Nothing AndAlso Convert.ToBoolean(workDays), " раб. дн.", " дн."))
            parts.Add(If(before, "до ", "с ") & FromDates(CStr(fromDate)))
            Return String.Join(" ", parts)
        End Function

        ''' <summary>
        ''' The date shifted by months and days, forward or, with "За", back; working days skip
        ''' Saturdays and Sundays and count from the date itself.
        ''' </summary>
        Friend Shared Function ShiftDate(ByVal startDate As Date, ByVal preposition As String, ByVal months As Integer, ByVal days As Integer, ByVal workDays As Boolean) As Date
            Dim direction As Integer = If(preposition = "За", -1, 1)
            If workDays Then
                Dim result As Date = startDate
                Dim left As Integer = days
                While left > 0
                    result = result.AddDays(direction)
                    If result.DayOfWeek <> DayOfWeek.Saturday AndAlso result.DayOfWeek <> DayOfWeek.Sunday Then left -= 1
                End While
                Return result
            End If
            Return startDate.AddMonths(months * direction).AddDays(days * direction)
        End Function

    End Class

End Namespace
