Namespace BO

    ''' <summary>The planning tasks (Appointments rows) and their dates.</summary>
    Partial Public NotInheritable Class AppointmentBO

        ''' <summary>The date a task without one has (1900-01-01).</summary>
        Private Shared ReadOnly EmptyDate As New Date(1900, 1, 1)

        ''' <summary>
        ''' The date of the task of an action of a procedure. An action without a deadline rule
        ''' (deadline 0) or without the procedure date it counts from (from_date) takes the date
        ''' planned by hand. Otherwise the date is the procedure date that from_date names, moved by
        ''' skip_months months and skip_days days (working days Monday to Friday when work_days is
        ''' set), back for the preposition "За" and forward for any other; the planned date stands
        ''' in when that procedure date is empty. With no date at all the result is 1900-01-01.
        ''' </summary>
        Public Shared Function CalculateAppointmentDateByAction(ByVal procedure As ManagerProcedureDS.ManagerProcedureRow, ByVal action As ActionDS.ActionRow, ByVal plannedDate As Date) As Date
            Dim planned As Date = If(plannedDate = Date.MinValue OrElse plannedDate = EmptyDate, EmptyDate, plannedDate)
            If action.IsdeadlineNull() OrElse action.deadline = 0 OrElse action.Isfrom_dateNull() OrElse action.from_date = String.Empty Then Return planned

            Dim column As String = action.from_date
            If column = "proc_start_resolute" AndAlso procedure.IsNull(column) Then column = "procedure_start"
            If Not procedure.Table.Columns.Contains(column) OrElse procedure.IsNull(column) Then Return planned

            Dim sign As Integer = If(Not action.Ispreposition_of_timeNull() AndAlso action.preposition_of_time = "За", -1, 1)
            Dim result As Date = CDate(procedure(column)).AddMonths(sign * NumberOf(action, "skip_months"))
            Dim days As Integer = NumberOf(action, "skip_days")
            If NumberOf(action, "work_days") = 0 Then Return result.AddDays(sign * days)
            While days > 0
                result = result.AddDays(sign)
                If result.DayOfWeek <> DayOfWeek.Saturday AndAlso result.DayOfWeek <> DayOfWeek.Sunday Then days -= 1
            End While
            Return result
        End Function

        ''' <summary>A column of the action as a number: empty is 0, a flag is 1 or 0.</summary>
        Private Shared Function NumberOf(ByVal action As DataRow, ByVal column As String) As Integer
            If action.IsNull(column) Then Return 0
            Dim value As Object = action(column)
            If TypeOf value Is Boolean Then Return If(CBool(value), 1, 0)
            Dim text As String = value.ToString().Trim()
            Dim flag As Boolean
            If Boolean.TryParse(text, flag) Then Return If(flag, 1, 0)
            Dim number As Integer
            Return If(Integer.TryParse(text, number), number, 0)
        End Function

    End Class

End Namespace
