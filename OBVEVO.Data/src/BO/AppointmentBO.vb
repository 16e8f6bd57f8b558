Imports GARTARO.Domain
Imports Newtonsoft.Json
Imports OBVEVO.Data.AppointmentDSTableAdapters

Namespace BO

    ''' <summary>
    ''' The tasks and events of the planning calendar (Appointments): the tasks of the actions of
    ''' the procedures' plans (type Action, ref_id the action), reminders and events from other
    ''' sources, as GARTARO.Domain.Appointment objects.
    ''' </summary>
    Public NotInheritable Class AppointmentBO

        Private Sub New()
        End Sub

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

        ''' <summary>The text of a task the court's calendar brought: the hearing, the debtor, the case and where.</summary>
        Public NotInheritable Class DescriptionHelper
            Private Sub New()
            End Sub

            Public Shared Function GetDefaultDescription(ByVal appointment As Appointment, ByVal deptor As DeptorDS.DeptorRow) As String
                Dim lines As New List(Of String) From {appointment.ShortDescription}
                If deptor IsNot Nothing AndAlso Not deptor.IsnameNull() Then lines.Add("Должник: " & deptor.name)
                If Not String.IsNullOrEmpty(appointment.Casenumber) Then lines.Add("Дело № " & appointment.Casenumber)
                If Not String.IsNullOrEmpty(appointment.HearingPlace) Then lines.Add("Место: " & appointment.HearingPlace)
                If Not String.IsNullOrEmpty(appointment.Address) Then lines.Add("Адрес: " & appointment.Address)
                If Not String.IsNullOrEmpty(appointment.Url) Then lines.Add(appointment.Url)
                Return String.Join(Environment.NewLine, lines.Where(Function(l) Not String.IsNullOrEmpty(l)))
            End Function
        End Class

        Private Shared Function Adapter(Optional ByVal transaction As IDbTransaction = Nothing, Optional ByVal connection As IDbConnection = Nothing) As AppointmentsTableAdapter
            Return New AppointmentsTableAdapter() With {.Transaction = transaction, .Connection = connection}
        End Function

        Private Shared Function Read(ByVal connection As IDbConnection, ByVal condition As String, ByVal ParamArray values As Object()) As AppointmentDS
            Dim result As New AppointmentDS()
            Adapter(Nothing, connection).FillWhere2(result.Appointments, condition, values)
            Return result
        End Function

        ''' <summary>The columns of a task as Appointments keeps them.</summary>
        Private Shared Function Columns(ByVal a As Appointment) As Dictionary(Of String, Object)
            Dim value As Func(Of Object, Object) = Function(v) If(v Is Nothing OrElse (TypeOf v Is Guid AndAlso DirectCast(v, Guid) = Guid.Empty), DBNull.Value, v)
            Return New Dictionary(Of String, Object) From {
                {"appointment_id", a.ID}, {"author_id", value(a.AuthorID)}, {"debtor_id", value(a.DebtorID)}, {"manproc_id", If(a.ManProcID.HasValue, value(a.ManProcID.Value), DBNull.Value)},
                {"appointment_date", a.AppointmentDate}, {"short_description", a.ShortDescription}, {"description", a.Description}, {"done", a.Done},
                {"law_text", a.LawText}, {"notes", a.Notes}, {"type", CShort(a.Type)}, {"debtor_name", a.Debtor}, {"ref_id", value(a.RefID)}, {"priority", a.Priority},
                {"tag", a.Tag}, {"google_event_id", a.GoogleEventId}, {"send_to_google_calendar", a.SendToGoogleCalendar}, {"appointment_end_date", a.AppointmentEndDate},
                {"updated_date", If(a.UpdatedDate = Date.MinValue, CObj(DBNull.Value), a.UpdatedDate)}, {"is_unread", a.IsUnread}, {"url", a.Url}, {"address", a.Address},
                {"hearing_place", a.HearingPlace}, {"casenumber", a.Casenumber}, {"task_status", a.TaskStatus}, {"histories", a.Histories}, {"assignee_id", value(a.AssigneeId)}}
        End Function

        ''' <summary>Saves a new task (a new id when it has none) and returns its id.</summary>
        Public Shared Function CreateAppointment(ByVal appointment As Appointment, Optional ByVal transaction As IDbTransaction = Nothing) As Guid
            If appointment.ID = Guid.Empty Then appointment.ID = Guid.NewGuid()
            Adapter(transaction).Save(Columns(appointment), True)
            Return appointment.ID
        End Function

        Public Shared Sub UpdateAppointment(ByVal appointment As Appointment, Optional ByVal transaction As IDbTransaction = Nothing)
            Adapter(transaction).Save(Columns(appointment), False)
        End Sub

        ''' <summary>The tasks of a data set as objects.</summary>
        Public Shared Function DSToList(ByVal ds As AppointmentDS) As List(Of Appointment)
            Dim result As New List(Of Appointment)
            For Each row As DataRow In ds.Appointments.Rows
                Dim v As Func(Of String, Object) = Function(c) If(row.Table.Columns.Contains(c) AndAlso Not row.IsNull(c), row(c), Nothing)
                Dim a As New Appointment() With {
                    .ID = CType(If(v("appointment_id"), Guid.Empty), Guid), .AuthorID = CType(If(v("author_id"), Guid.Empty), Guid), .DebtorID = CType(If(v("debtor_id"), Guid.Empty), Guid),
                    .ManProcID = CType(v("manproc_id"), Guid?), .AppointmentDate = CDate(If(v("appointment_date"), Date.MinValue)), .ShortDescription = CStr(If(v("short_description"), "")),
                    .Description = CStr(If(v("description"), "")), .Done = CBool(If(v("done"), False)), .LawText = CStr(If(v("law_text"), "")), .Notes = CStr(If(v("notes"), "")),
                    .Type = CInt(If(v("type"), 0)), .Debtor = CStr(v("debtor_name")), .RefID = CType(If(v("ref_id"), Guid.Empty), Guid), .Priority = CInt(If(v("priority"), 0)),
                    .Tag = CInt(If(v("tag"), 0)), .GoogleEventId = CStr(v("google_event_id")), .SendToGoogleCalendar = CBool(If(v("send_to_google_calendar"), False)),
                    .UpdatedDate = CDate(If(v("updated_date"), Date.MinValue)), .IsUnread = CBool(If(v("is_unread"), False)), .Url = CStr(v("url")), .Address = CStr(v("address")),
                    .HearingPlace = CStr(v("hearing_place")), .Casenumber = CStr(v("casenumber")), .TaskStatus = CInt(If(v("task_status"), 0)), .Histories = CStr(If(v("histories"), "")),
                    .AssigneeId = CType(If(v("assignee_id"), Guid.Empty), Guid)}
                If v("appointment_end_date") IsNot Nothing Then a.AppointmentEndDate = CDate(v("appointment_end_date"))
                result.Add(a)
            Next
            Return result
        End Function

        Public Shared Function GetAll() As AppointmentDS
            Return Read(Nothing, Nothing)
        End Function

        Public Shared Function GetAppointmentByID(ByVal appointmentId As Guid, Optional ByVal connection As IDbConnection = Nothing) As AppointmentDS
            Return Read(connection, "AP.appointment_id = @p0", appointmentId)
        End Function

        Public Shared Function GetAppoinmentsByManProcID(ByVal manProcId As Guid, Optional ByVal connection As IDbConnection = Nothing) As AppointmentDS
            Return Read(connection, "AP.manproc_id = @p0", manProcId)
        End Function

        ''' <summary>The tasks of a period, of one procedure or (Guid.Empty) of all, for the export to a calendar.</summary>
        Public Shared Function GetAppointmentForExport(ByVal startDate As Date, ByVal endDate As Date, Optional ByVal manProcId As Guid = Nothing, Optional ByVal connection As IDbConnection = Nothing) As AppointmentDS
            Return Read(connection, "AP.appointment_date >= @p0 AND AP.appointment_date < @p1 AND (@p2 = '00000000-0000-0000-0000-000000000000' OR AP.manproc_id = @p2)",
                        startDate.Date, endDate.Date.AddDays(1), manProcId)
        End Function

        ''' <summary>The tasks of some kinds (reminders and the like), whatever their procedure.</summary>
        Public Shared Function GetAppointmentsWithTypes(ByVal types As AppointmentType()) As List(Of Appointment)
            Return DSToList(Read(Nothing, "AP.type IN (" & String.Join(", ", types.Select(Function(t, i) "@p" & i)) & ")", types.Select(Function(t) CObj(CShort(t))).ToArray()))
        End Function

        ''' <summary>The tasks of a period of the procedures of the data set and those of no procedure.</summary>
        Public Shared Function GetAppointmentsForPeriod(ByVal startDate As Date, ByVal finishDate As Date, ByVal procedures As ManagerProcedureDS, Optional ByVal connection As IDbConnection = Nothing) As List(Of Appointment)
            Dim ids As New HashSet(Of Guid)(procedures.ManagerProcedure.Select(Function(p) p.manproc_id))
            Return DSToList(Read(connection, "AP.appointment_date >= @p0 AND AP.appointment_date < @p1", startDate.Date, finishDate.Date.AddDays(1))).
                Where(Function(a) Not a.ManProcID.HasValue OrElse ids.Contains(a.ManProcID.Value)).ToList()
        End Function

        Public Shared Function GetAppointmentsForMonth(ByVal month As Integer, ByVal year As Integer, ByVal procedures As ManagerProcedureDS, Optional ByVal connection As IDbConnection = Nothing) As List(Of Appointment)
            Dim first As New Date(year, month, 1)
            Return GetAppointmentsForPeriod(first, first.AddMonths(1).AddDays(-1), procedures, connection)
        End Function

        ''' <summary>The tasks of a day (today when none is given).</summary>
        Public Shared Function GetAppointmentsForDate(ByVal day As Date?, Optional ByVal connection As IDbConnection = Nothing) As List(Of Appointment)
            Dim d As Date = If(day, Date.Today).Date
            Return DSToList(Read(connection, "AP.appointment_date >= @p0 AND AP.appointment_date < @p1", d, d.AddDays(1)))
        End Function

        ''' <summary>The date of the latest task the court's calendar (the case file) brought (Nothing for none).</summary>
        Public Shared Function GetCaseBookAppointmentMaxDate(ByVal manProcId As Guid) As Date?
            Dim day As Object = New BOQuery().Value("SELECT MAX(appointment_date) FROM Appointments WHERE manproc_id = @p0 AND casenumber IS NOT NULL", manProcId)
            Return If(day Is Nothing, CType(Nothing, Date?), CDate(day))
        End Function

        Public Shared Function DeleteByID(ByVal appointmentId As Guid, Optional ByVal connection As IDbConnection = Nothing) As Boolean
            Return Adapter(Nothing, connection).Run("DELETE FROM Appointments WHERE appointment_id = @p0", appointmentId) > 0
        End Function

        ''' <summary>Deletes the tasks of an action (or a meeting) of a procedure.</summary>
        Public Shared Sub DeleteByActionID(ByVal manProcId As Guid, ByVal refId As Guid, Optional ByVal transaction As IDbTransaction = Nothing)
            Adapter(transaction).Run("DELETE FROM Appointments WHERE manproc_id = @p0 AND ref_id = @p1", manProcId, refId)
        End Sub

        Public Shared Sub UpdateAppointmentReadStatus(ByVal appointmentId As Guid, ByVal isUnread As Boolean)
            Adapter().Run("UPDATE Appointments SET is_unread = @p0 WHERE appointment_id = @p1", isUnread, appointmentId)
        End Sub

        Public Shared Sub UpdateSendToGoogleCalendarAll(ByVal sendToGoogle As Boolean)
            Adapter().Run("UPDATE Appointments SET send_to_google_calendar = @p0", sendToGoogle)
        End Sub

        ''' <summary>The task of an action done or undone marks the action in its procedure the same.</summary>
        Public Shared Sub UpdateActionByAppointment(ByVal appointment As Appointment)
            If appointment.Type <> AppointmentType.Action OrElse Not appointment.ManProcID.HasValue OrElse appointment.RefID = Guid.Empty Then Return
            ActionStatusBO.ChangeToDoneAction(appointment.ManProcID.Value, appointment.RefID, appointment.Done, Date.Now)
        End Sub

        ''' <summary>A new task of an action of a procedure on a date, by and for a user.</summary>
        Friend Shared Function ActionTask(ByVal procedure As ManagerProcedureDS.ManagerProcedureRow, ByVal refId As Guid, ByVal title As String, ByVal description As String,
                                          ByVal lawText As String, ByVal type As AppointmentType, ByVal tag As Integer, ByVal day As Date, ByVal user As User) As Appointment
            Dim userId As Guid = If(user Is Nothing, Guid.Empty, user.Id)
            Return New Appointment() With {
                .ID = Guid.NewGuid(), .AuthorID = userId, .AssigneeId = userId, .ManProcID = procedure.manproc_id, .DebtorID = procedure.deptor_id,
                .Debtor = DeptorBO.GetDeptorName(procedure.deptor_id), .ShortDescription = title, .Description = description, .LawText = lawText,
                .Type = type, .RefID = refId, .Tag = tag, .AppointmentDate = day, .AppointmentEndDate = day.AddHours(1), .TaskStatus = 1,
                .Histories = JsonConvert.SerializeObject({New TaskHistoryItem() With {.TaskDate = Date.Now, .Descr = "Задача создана", .UserName = If(user Is Nothing, "", user.Login)}})}
        End Function

        Private Shared Function ActionTask(ByVal procedure As ManagerProcedureDS.ManagerProcedureRow, ByVal action As ActionDS.ActionRow, ByVal day As Date, ByVal user As User) As Appointment
            Return ActionTask(procedure, action.action_id, If(action.IsnameNull(), "", action.name), If(action.IsrecommendationsNull(), "", action.recommendations),
                              If(action.IsdescriptionNull(), "", action.description), AppointmentType.Action, If(action.IspriorityNull(), 0, action.priority), day, user)
        End Function

        ''' <summary>Gives a procedure a task for each of its type's actions that its rule dates.</summary>
        Public Shared Sub CreateAppointmentsByManProc(ByVal procedure As ManagerProcedureDS.ManagerProcedureRow, ByVal actions As ActionDS, ByVal user As User, Optional ByVal transaction As IDbTransaction = Nothing)
            For Each action As ActionDS.ActionRow In actions.Action
                Dim day As Date = CalculateAppointmentDateByAction(procedure, action, Date.MinValue)
                If day <> EmptyDate Then CreateAppointment(ActionTask(procedure, action, day, user), transaction)
            Next
        End Sub

        ''' <summary>Moves the tasks of the procedure's actions to the dates its changed dates give them.</summary>
        Public Shared Sub UpdateAppointmentsByManagerProcedure(ByVal procedure As ManagerProcedureDS.ManagerProcedureRow, Optional ByVal transaction As IDbTransaction = Nothing)
            Dim tasks As New AppointmentDS()
            Adapter(transaction).FillWhere2(tasks.Appointments, "AP.manproc_id = @p0 AND AP.type = @p1 AND AP.ref_id IS NOT NULL", procedure.manproc_id, CShort(AppointmentType.Action))
            For Each task As Appointment In DSToList(tasks)
                Dim action As ActionDS.ActionRow = ActionBO.GetById(task.RefID).Action.FirstOrDefault()
                If action Is Nothing Then Continue For
                Dim day As Date = CalculateAppointmentDateByAction(procedure, action, task.AppointmentDate)
                If day = EmptyDate OrElse day = task.AppointmentDate Then Continue For
                task.AppointmentDate = day
                UpdateAppointment(task, transaction)
            Next
        End Sub

        ''' <summary>The task of an action follows the action's state: its planned date and whether done; made when it has none.</summary>
        Public Shared Sub UpdateAppointmentByAction(ByVal manProcId As Guid, ByVal actionId As Guid, ByVal status As ActionStatusDS.ActionStatusRow, ByVal user As User, Optional ByVal transaction As IDbTransaction = Nothing)
            Dim tasks As New AppointmentDS()
            Adapter(transaction).FillWhere2(tasks.Appointments, "AP.manproc_id = @p0 AND AP.ref_id = @p1", manProcId, actionId)
            Dim task As Appointment = DSToList(tasks).FirstOrDefault()
            If task Is Nothing Then
                If status.Isplanned_dateNull() Then Return
                Dim procedure As ManagerProcedureDS.ManagerProcedureRow = ManagerProcedureBO.GetByManProcId(manProcId, transaction).ManagerProcedure.FirstOrDefault()
                Dim action As ActionDS.ActionRow = ActionBO.GetById(actionId).Action.FirstOrDefault()
                If procedure Is Nothing OrElse action Is Nothing Then Return
                task = ActionTask(procedure, action, status.planned_date, user)
                task.Done = Not status.Isdone_actionNull() AndAlso status.done_action
                CreateAppointment(task, transaction)
                Return
            End If
            If Not status.Isplanned_dateNull() Then task.AppointmentDate = status.planned_date
            task.Done = Not status.Isdone_actionNull() AndAlso status.done_action
            task.UpdatedDate = Date.Now
            UpdateAppointment(task, transaction)
        End Sub

    End Class

End Namespace
