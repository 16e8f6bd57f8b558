' Keeps one reminder appointment about paying for technical support, set five days before
' WorkspaceState.MaxSupportDate, for workspaces whose registration status is IsSupported.
' CheckSupportReminder looks for appointments of the SupportEndBackupRemind type. It moves the
' first one to the current reminder date when the date differs, or creates a new one when none
' exist. Both paths give the reminder a one-hour span and mark it unread.
Imports OBVEVO.Data.BO

Namespace CreditorClaims
Public Class SupportRenewalReminder
    Private Const RemindDaysBefore As Integer = 5

    Private Shared ReadOnly Property SupportEndRemindDate As DateTime
        Get
            ' For example, a MaxSupportDate of the 31st at 00:00 gives a reminder on the 26th at
            ' 00:00.
            Return WorkspaceState.MaxSupportDate.AddDays(-RemindDaysBefore)
        End Get
    End Property

    Public Shared Sub CheckSupportReminder()
        If WorkspaceState.GetStatusRegistred = OBVEVO.WorkContext.StatusRegistred.IsSupported Then
            Dim appointments = AppointmentBO.GetAppointmentsWithTypes(
                {GARTARO.Domain.AppointmentType.SupportEndBackupRemind})
            If appointments IsNot Nothing AndAlso appointments.Count > 0 Then
                ' Only the first returned appointment is checked and moved. The DateTime
                ' comparison is exact, so a difference in time of day also triggers an update.
                If appointments(0).AppointmentDate <> SupportEndRemindDate Then UpdateRemind(appointments(0))
            Else
                CreateRemind()
            End If
        End If
    End Sub

    Private Shared Sub CreateRemind()
        Dim remind As New GARTARO.Domain.Appointment With {
            .ShortDescription = "Не забудьте оплатить «Техническую поддержку LORDATEC» на следующий год",
            .Description = "Оплата годовой услуги возможна на сайте support.example без комиссии картой или по счёту. Телефон для связи +7 000 000-00-00",
            .AppointmentDate = SupportEndRemindDate
        }

        remind.AppointmentEndDate = remind.AppointmentDate.AddHours(1)
        remind.Type = GARTARO.Domain.AppointmentType.SupportEndBackupRemind
        remind.IsUnread = True
        remind.UpdatedDate = Date.Now
        ' The current user is the history entry's subject, the author and the assignee.
        remind.Histories = TaskHistoryHelper.CreateHistoryItem(WorkspaceState.CurrentUser)
        remind.AuthorID = WorkspaceState.CurrentUser.Id
        remind.AssigneeId = WorkspaceState.CurrentUser.Id
        remind.TaskStatus = OBVEVO.Domain.Appointments.TaskStatuses.Todo

        AppointmentBO.CreateAppointment(remind, Nothing)
    End Sub

    Private Shared Sub UpdateRemind(eEfrsbSetting As GARTARO.Domain.Appointment)
        eEfrsbSetting.AppointmentDate = SupportEndRemindDate
        eEfrsbSetting.AppointmentEndDate = eEfrsbSetting.AppointmentDate.AddHours(1)
        eEfrsbSetting.IsUnread = True
        ' Resetting Done makes a reminder that was completed earlier pending again once the
        ' support end date changes.
        eEfrsbSetting.Done = False
        eEfrsbSetting.UpdatedDate = Date.Now

        AppointmentBO.UpdateAppointment(eEfrsbSetting)
    End Sub
End Class
End Namespace
