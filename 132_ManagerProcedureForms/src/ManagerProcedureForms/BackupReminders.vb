' Keeps a single database-backup reminder appointment for the current user. ShowReminders fetches
' the DatabaseBackupRemind appointments and picks one of two paths. If none exist,
' CreatingAppointment_1 builds a new one. If the first one found is already past due,
' ChangingAppointment_1 moves it forward. Both paths set the due date 14 days from the moment of
' the call and reset the status to NotConfirmed. Both read WorkspaceState.CurrentUser, so it must
' be set before the call.
Imports GARTARO.Domain
Imports System.Text

Namespace ManagerProcedureForms
''' <summary>
''' Keeps one AddBackup reminder for the current manager that recurs every 14 days. Needs
''' WorkspaceState.CurrentUser to be set.
''' </summary>
Public Class BackupReminders

    Public Shared Sub ShowReminders()
        ' Only the first element of the result is ever examined. Any further reminders of this
        ' type are left untouched.
        Dim oListAppointment As List(Of GARTARO.Domain.Appointment) = OBVEVO.Data.BO.AppointmentBO.GetAppointmentsWithTypes(New GARTARO.Domain.AppointmentType() {GARTARO.Domain.AppointmentType.DatabaseBackupRemind})

        If Not oListAppointment Is Nothing AndAlso oListAppointment.Count > 0 Then
            ' A reminder that is still in the future is not changed. For example, one due in three
            ' days stays as it is. Once its date has passed, it is rescheduled.
            If DateTime.Now > oListAppointment(0).AppointmentDate Then
                ChangingAppointment_1(oListAppointment(0))
            End If
        Else
            ' Reached when the lookup returns Nothing or an empty list.
            CreatingAppointment_1()
        End If
    End Sub

    Private Shared Sub CreatingAppointment_1()
        Dim oAppointment As New GARTARO.Domain.Appointment()
        Dim sShortDescription As String = "Сделайте резервную копию базы данных"
        oAppointment.ShortDescription = sShortDescription
        Dim sDescription As New StringBuilder()
        ' The description is a numbered list of four instruction lines, joined with line breaks.
        sDescription.AppendLine("1) Зайдите в основное меню программы.")
        sDescription.AppendLine("2) Выберите пункт ""Настройки приложения"".")
        sDescription.AppendLine("3) В разделе ""Резервное копирование"" нажмите на кнопку ""Создать"".")
        sDescription.AppendLine("4) Следуйте инструкциям мастера создания резервной копии базы данных.")
        oAppointment.Description = sDescription.ToString()
        ' The reminder falls due 14 days after creation and lasts one hour. For example, created
        ' at 10:00 today, it runs 10:00–11:00 two weeks later.
        oAppointment.AppointmentDate = DateTime.Now.AddDays(14)
        oAppointment.AppointmentEndDate = oAppointment.AppointmentDate.AddHours(1)
        oAppointment.Type = GARTARO.Domain.AppointmentType.DatabaseBackupRemind
        oAppointment.IsUnread = True
        oAppointment.UpdatedDate = DateTime.Now
        oAppointment.Histories = OBVEVO.Data.BO.TaskHistoryHelper.CreateHistoryItem(WorkspaceState.CurrentUser)
        oAppointment.AuthorID = WorkspaceState.CurrentUser.Id
        oAppointment.AssigneeId = WorkspaceState.CurrentUser.Id
        oAppointment.TaskStatus = GARTARO.Domain.TaskStatus.NotConfirmed
        ' The second argument is passed as Nothing.
        OBVEVO.Data.BO.AppointmentBO.CreateAppointment(oAppointment, Nothing)
    End Sub

    Private Shared Sub ChangingAppointment_1(ByVal appointment As GARTARO.Domain.Appointment)
        appointment.AppointmentDate = DateTime.Now.AddDays(14)
        appointment.AppointmentEndDate = appointment.AppointmentDate.AddHours(1)
        appointment.IsUnread = True
        ' Clearing Done and marking it unread makes the rescheduled reminder show again as a new,
        ' outstanding item.
        appointment.Done = False
        ' Author and assignee are filled in only when they are empty, so an owner that is already
        ' set is kept.
        If appointment.AuthorID = Guid.Empty Then
            appointment.AuthorID = WorkspaceState.CurrentUser.Id
        End If
        If appointment.AssigneeId = Guid.Empty Then
            appointment.AssigneeId = WorkspaceState.CurrentUser.Id
        End If
        appointment.UpdatedDate = DateTime.Now
        appointment.TaskStatus = GARTARO.Domain.TaskStatus.NotConfirmed
        OBVEVO.Data.BO.AppointmentBO.UpdateAppointment(appointment)
    End Sub

End Class
End Namespace
