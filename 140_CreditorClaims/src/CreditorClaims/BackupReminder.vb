' Keeps a recurring reminder to back up the database. CheckBackupReminder looks up appointments of
' the backup-reminder type. With none, it creates one due 14 days from now. With at least one, it
' checks only the first: once that date has passed, it moves the reminder 14 days ahead and marks
' it unread and not done again. Author and assignee come from WorkspaceState.CurrentUser, which
' must be set before either path runs.
Imports System.Text
Imports GARTARO.Domain
Imports OBVEVO.Data.BO

Namespace CreditorClaims
    ''' <summary>
    ''' Напоминание о создании резервной копии базы данных
    ''' </summary>
    Public Class BackupReminder

        Public Shared Sub CheckBackupReminder()
            Dim appointments As List(Of Appointment) = AppointmentBO.GetAppointmentsWithTypes(New AppointmentType() {AppointmentType.DatabaseBackupRemind})
            ' Nothing and an empty list are handled alike. When several reminders exist, only the
            ' first is examined and the others are left unchanged.
            If appointments IsNot Nothing AndAlso appointments.Count > 0 Then
                ' The check is strictly later than the due date. For example, a reminder due at
                ' 10:00 is reset by a check at 10:01, getting a new date 14 days after that moment
                ' and an end one hour later.
                If DateTime.Now > appointments(0).AppointmentDate Then
                    ResetBackupReminder(appointments(0))
                End If
            Else
                CreateBackupReminder()
            End If
        End Sub

        Private Shared Sub CreateBackupReminder()
            ' AppendLine joins the numbered menu steps with line breaks, so the description reads
            ' as a list.
            Dim appointment As New Appointment() With {.ShortDescription = "Сделайте резервную копию базы данных"}
            Dim description As New StringBuilder()
            description.AppendLine("1) Зайдите в основное меню программы.")
            description.AppendLine("2) Выберите пункт ""Настройки приложения"".")
            description.AppendLine("3) В разделе ""Резервное копирование"" нажмите на кнопку ""Создать"".")
            description.AppendLine("4) Следуйте инструкциям мастера создания резервной копии базы данных.")
            appointment.Description = description.ToString()
            appointment.AppointmentDate = DateTime.Now.AddDays(14)
            appointment.AppointmentEndDate = appointment.AppointmentDate.AddHours(1)
            appointment.Type = 21
            appointment.IsUnread = True
            appointment.UpdatedDate = DateTime.Now
            appointment.Histories = TaskHistoryHelper.CreateHistoryItem(WorkspaceState.CurrentUser)
            appointment.AuthorID = WorkspaceState.CurrentUser.Id
            appointment.AssigneeId = WorkspaceState.CurrentUser.Id
            appointment.TaskStatus = 1
            AppointmentBO.CreateAppointment(appointment, Nothing)
        End Sub

        Private Shared Sub ResetBackupReminder(appointment As Appointment)
            appointment.AppointmentDate = DateTime.Now.AddDays(14)
            appointment.AppointmentEndDate = appointment.AppointmentDate.AddHours(1)
            appointment.IsUnread = True
            appointment.Done = False
            ' Author and assignee are filled only when empty, so values already set survive every
            ' reset.
            If appointment.AuthorID = Guid.Empty Then
                appointment.AuthorID = WorkspaceState.CurrentUser.Id
            End If
            If appointment.AssigneeId = Guid.Empty Then
                appointment.AssigneeId = WorkspaceState.CurrentUser.Id
            End If
            appointment.UpdatedDate = DateTime.Now
            appointment.TaskStatus = 1
            AppointmentBO.UpdateAppointment(appointment)
        End Sub

    End Class
End Namespace
