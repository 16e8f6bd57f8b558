' Keeps a single reminder task, five days before support ends, for customers whose registration
' status is IsSupported. RemindAboutSupport looks up existing reminders of the
' SupportEndBackupRemind type. It either moves the first one to the current reminder date or, when
' there is none, creates one for the current user.
Imports OBVEVO.Common
Imports OBVEVO.Data.BO

Namespace ManagerProcedureForms
    Public Class SupportReminder
        Private Const DaysBeforeSupportEnd As Integer = 5

        Private Shared ReadOnly Property SupportEndRemindDate As DateTime
            Get
                ' A support end at midnight of some day puts the reminder at midnight five days
                ' earlier, and the callers end it one hour later.
                Return WorkspaceState.MaxSupportDate.AddDays(-DaysBeforeSupportEnd)
            End Get
        End Property

        Public Shared Sub RemindAboutSupport()

            If WorkspaceState.GetStatusRegistred = OBVEVO.WorkContext.StatusRegistred.IsSupported Then
                Dim checkList As List(Of GARTARO.Domain.Appointment) = AppointmentBO.GetAppointmentsWithTypes(New GARTARO.Domain.AppointmentType() {GARTARO.Domain.AppointmentType.SupportEndBackupRemind})
                If checkList IsNot Nothing AndAlso checkList.Count > 0 Then
                    ' Dates compare exactly, time included; an unchanged date leaves the reminder
                    ' as the user last set it, read or done.
                    If Not checkList(0).AppointmentDate = SupportEndRemindDate Then
                        UpdateReminder(checkList(0))
                    End If
                Else
                    CreateReminder()
                End If
            End If
        End Sub

        Private Shared Sub CreateReminder()
            Dim appointment As GARTARO.Domain.Appointment = New GARTARO.Domain.Appointment With {
                .ShortDescription = "Не забудьте оплатить «Техническую поддержку LORDATEC» на следующий год",
                .Description = "Оплата годовой услуги возможна на сайте vendor.example без комиссии картой или по счёту. Телефон для связи +7 000 000-00-00",
                .AppointmentDate = SupportEndRemindDate
            }
            appointment.AppointmentEndDate = appointment.AppointmentDate.AddHours(1)
            appointment.Type = CInt(GARTARO.Domain.AppointmentType.SupportEndBackupRemind)
            appointment.IsUnread = True
            appointment.UpdatedDate = DateTime.Now
            ' The history entry, author and assignee are all the current user.
            Dim histories As String = TaskHistoryHelper.CreateHistoryItem(WorkspaceState.CurrentUser)
            appointment.Histories = histories
            appointment.AuthorID = WorkspaceState.CurrentUser.Id
            appointment.AssigneeId = WorkspaceState.CurrentUser.Id
            appointment.TaskStatus = OBVEVO.Domain.Appointments.TaskStatuses.Todo
            AppointmentBO.CreateAppointment(appointment, Nothing)
        End Sub

        Private Shared Sub UpdateReminder(appointment As GARTARO.Domain.Appointment)
            ' Moving the date also marks the reminder unread and not done, so it shows again.
            appointment.AppointmentDate = SupportEndRemindDate
            appointment.AppointmentEndDate = appointment.AppointmentDate.AddHours(1)
            appointment.IsUnread = True
            appointment.Done = False
            appointment.UpdatedDate = DateTime.Now
            AppointmentBO.UpdateAppointment(appointment)
        End Sub


    End Class
End Namespace
