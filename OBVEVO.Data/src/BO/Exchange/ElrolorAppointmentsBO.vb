Imports GARTARO.Domain
Imports OBVEVO.Domain.Efrsb

Namespace BO

    ''' <summary>
    ''' The data exchange's tasks in "Planning" from the debtor's loaded EFRSB messages: one task a
    ''' trade or meeting, lasting an hour, that points at its message (ref_id). A message is taken
    ''' once (ElrolorMessages.is_processed), also when it names no date.
    ''' </summary>
    Public NotInheritable Class ElrolorAppointmentsBO

        Private Sub New()
        End Sub

        Public Shared Function AddTradeAppointments(ByVal manProcId As Guid, ByVal debtorId As Guid) As List(Of Appointment)
            Return AddAppointments(manProcId, debtorId,
                Function(messageId, transaction)
                    Dim trade As TradeInfo = ElrolorMessagesBO.GetTradeInfo(messageId, transaction)
                    If trade Is Nothing Then Return Nothing
                    Return New Appointment() With {.Type = AppointmentType.EfrsbTrade, .AppointmentDate = trade.TradeDate, .Address = trade.TradeSite, .Url = trade.EfrsbUrl}
                End Function)
        End Function

        Public Shared Function AddMeetingAppointments(ByVal manProcId As Guid, ByVal debtorId As Guid) As List(Of Appointment)
            Dim types As New Dictionary(Of MeetingType, AppointmentType) From {
                {MeetingType.Creditor, AppointmentType.EfrsbCreditorMeeting}, {MeetingType.Committee, AppointmentType.EfrsbCommitteeMeeting},
                {MeetingType.Worker, AppointmentType.EfrsbWorkerMeeting}, {MeetingType.ParticipantsBuilding, AppointmentType.EfrsbParticipantsBuildingMeeting}}
            Return AddAppointments(manProcId, debtorId,
                Function(messageId, transaction)
                    Dim meeting As MeetingInfo = ElrolorMessagesBO.GetMeetingInfo(messageId, transaction)
                    If meeting Is Nothing Then Return Nothing
                    Return New Appointment() With {.Type = types(meeting.Type), .AppointmentDate = meeting.MeetingDate, .Address = meeting.MeetingSite, .Url = meeting.EfrsbUrl}
                End Function)
        End Function

        ''' <summary>
        ''' The tasks made from the debtor's messages not yet taken that read gives (Nothing for a
        ''' message of another kind, which stays for the other kind's run); saved with the marks in
        ''' one transaction.
        ''' </summary>
        Private Shared Function AddAppointments(ByVal manProcId As Guid, ByVal debtorId As Guid, ByVal read As Func(Of Integer, IDbTransaction, Appointment)) As List(Of Appointment)
            Dim result As New List(Of Appointment)()
            Dim transaction As IDbTransaction = DB.g_Connection.BeginTransaction(IsolationLevel.ReadCommitted)
            Try
                Dim query As New BOQuery(transaction)
                Dim messages As New DataTable()
                query.Fill(messages, "SELECT message_id FROM ElrolorMessages WHERE debtor_id = @p0 AND NOT is_processed ORDER BY message_id", debtorId)
                Dim procedures As ManagerProcedureDS = ManagerProcedureBO.GetByManProcId(manProcId, transaction)
                Dim debtors As DeptorDS = DeptorBO.GetByManprocId(manProcId, transaction)
                If procedures.ManagerProcedure.Count = 0 OrElse debtors.Deptor.Count = 0 Then
                    transaction.Rollback()
                    Return result
                End If
                Dim procedure As ManagerProcedureDS.ManagerProcedureRow = procedures.ManagerProcedure(0)
                Dim debtor As DeptorDS.DeptorRow = debtors.Deptor(0)
                Dim debtorName As String = DeptorBO.GetShortDebtorName(debtor)
                For Each row As DataRow In messages.Rows
                    Dim messageId As Integer = CInt(row("message_id"))
                    Dim appointment As Appointment = read(messageId, transaction)
                    If appointment Is Nothing Then Continue For
                    Dim refId As Guid = OBVEVO.Common.Util.ConvertIntToGuid(messageId)
                    Dim known As Object = query.Value("SELECT COUNT(*) FROM Appointments WHERE ref_id = @p0 AND type = @p1", refId, CShort(appointment.Type))
                    If appointment.AppointmentDate <> Date.MinValue AndAlso CLng(known) = 0 Then
                        appointment.ID = Guid.NewGuid()
                        appointment.AppointmentEndDate = appointment.AppointmentDate.AddHours(1)
                        appointment.Casenumber = If(procedure.Isverdict_def_idNull(), String.Empty, procedure.verdict_def_id)
                        appointment.DebtorID = debtor.deptor_id
                        appointment.ManProcID = manProcId
                        appointment.RefID = refId
                        appointment.IsUnread = True
                        appointment.LawText = String.Empty
                        appointment.Notes = String.Empty
                        appointment.ShortDescription = ShortTitle(CType(appointment.Type, AppointmentType)) & debtorName
                        appointment.Description = AppointmentBO.DescriptionHelper.GetDefaultDescription(appointment, debtor)
                        AppointmentBO.CreateAppointment(appointment, transaction)
                        result.Add(appointment)
                    End If
                    query.Run("UPDATE ElrolorMessages SET is_processed = @p0 WHERE message_id = @p1", True, messageId)
                Next
                transaction.Commit()
                Return result
            Catch
                transaction.Rollback()
                Throw
            End Try
        End Function

        Private Shared Function ShortTitle(ByVal type As AppointmentType) As String
            Select Case type
                Case AppointmentType.EfrsbTrade : Return "Торги: "
                Case AppointmentType.EfrsbCreditorMeeting : Return "СК: "
                Case AppointmentType.EfrsbCommitteeMeeting : Return "КК: "
                Case AppointmentType.EfrsbWorkerMeeting : Return "СР: "
                Case Else : Return "СД: "
            End Select
        End Function

    End Class

End Namespace
