Imports OBVEVO.Data
Imports GARTARO.Domain
Imports OBVEVO.Analytics.GoogleCalendarAPI.Models
Imports OBVEVO.Analytics

Namespace OBVEVO.Interop.GoogleCalendarSync
    ' The rest of GoogleCalendarSync that DoSync and ExportGoogleCalendarEvents call: taking the
    ' calendar's changes into the appointments, and building the event of an appointment.
    Partial Public Class GoogleCalendarSync

        Private Shared ReadOnly EfrsbTypes As AppointmentType() = {AppointmentType.EfrsbTrade, AppointmentType.EfrsbCreditorMeeting, AppointmentType.EfrsbCommitteeMeeting, AppointmentType.EfrsbWorkerMeeting, AppointmentType.EfrsbParticipantsBuildingMeeting}
        Private Shared ReadOnly EfrsbKinds As String() = {"СК", "КК", "СР", "СД", "Т"}

        ''' <summary>
        ''' Takes the calendar's newer events into the linked appointments, links the events made
        ''' by AMA to the unlinked appointment they were made from, and unlinks the appointments
        ''' whose event is gone.
        ''' </summary>
        ''' <returns>The appointments updated from the calendar</returns>
        Private Function GetGoogleCalendarEvents(ByVal allApp As List(Of Appointment), ByVal loadedEvents As List(Of GoogleEvent)) As List(Of Appointment)
            Dim linked As New Dictionary(Of String, Appointment)()
            Dim updated As New List(Of Appointment)()

            For Each app As Appointment In allApp
                If _cancelled Then Throw New OperationCanceledException
                If String.IsNullOrEmpty(app.GoogleEventId) Then Continue For
                If app.ManProcID.HasValue AndAlso Not _activeManProcIds.Contains(app.ManProcID.Value) Then Continue For

                If Not linked.ContainsKey(app.GoogleEventId) Then
                    linked.Add(app.GoogleEventId, app)
                Else
                    ' A second appointment with the same event loses the link and is exported anew.
                    app.GoogleEventId = Nothing
                    app.SendToGoogleCalendar = False
                    app.IsUnread = True
                    BO.AppointmentBO.UpdateAppointment(app)
                End If
            Next

            For i As Integer = 0 To loadedEvents.Count - 1
                If _cancelled Then Throw New OperationCanceledException
                Dim gEvent As GoogleEvent = loadedEvents(i)

                If Not linked.ContainsKey(gEvent.iCalUID) Then
                    If IsCreatedByAma(gEvent) Then
                        Dim found As Appointment = FindDuplicateAppointment(allApp, gEvent)
                        If found IsNot Nothing Then
                            found.GoogleEventId = gEvent.iCalUID
                            found.IsUnread = True
                            found.UpdatedDate = gEvent.UpdatedRaw
                            BO.AppointmentBO.UpdateAppointment(found)
                            RaiseEvent DownloadedFromGoogle(found)
                        End If
                    End If
                    Continue For
                End If

                Dim app As Appointment = linked(gEvent.iCalUID)
                ' Appointments no longer sent, done, or not older than the event keep their text.
                If Not app.SendToGoogleCalendar OrElse app.Done OrElse app.UpdatedDate >= gEvent.UpdatedRaw Then
                    linked.Remove(gEvent.iCalUID)
                    Continue For
                End If

                FillAppointment(gEvent, app)
                If EfrsbTypes.Contains(CType(app.Type, AppointmentType)) AndAlso EfrsbKinds.Contains(GetEventKind(gEvent)) Then
                    ' A register event whose text differs from the generated one was edited by
                    ' hand: it becomes an ordinary event.
                    Dim debtor As DeptorDS.DeptorRow = GetAppointmentDeptor(app)
                    Dim generated As String = ConvertLinksToHtml(AppointmentDescriptions.AppointmentTextBuilder.GetAppointmentText(app, debtor))
                    If gEvent.description <> generated OrElse gEvent.summary <> GetShortDescription(CType(app.Type, AppointmentType), debtor) Then
                        Try
                            gEvent = ApplyGoogleEvent(app, gEvent)
                        Catch ex As GoogleCalendarAPI.GoogleCalendarAPIException
                            logger.Error("Ошибка при обновлении события в Google календаре", ex)
                            linked.Remove(gEvent.iCalUID)
                            Continue For
                        End Try
                        loadedEvents(i) = gEvent
                    End If
                Else
                    app.ShortDescription = gEvent.summary
                    app.Description = ConvertHtmlToText(gEvent.description)
                End If

                updated.Add(app)
                RaiseEvent DownloadedFromGoogle(app)
                app.UpdatedDate = gEvent.UpdatedRaw
                BO.AppointmentBO.UpdateAppointment(app)
                linked.Remove(app.GoogleEventId)
            Next

            ' What is left was linked to events that the calendar no longer has.
            For Each app As Appointment In linked.Values
                If _cancelled Then Throw New OperationCanceledException
                If app.SendToGoogleCalendar Then
                    app.GoogleEventId = String.Empty
                    app.SendToGoogleCalendar = False
                    app.IsUnread = True
                    BO.AppointmentBO.UpdateAppointment(app)
                End If
            Next

            Return updated
        End Function

        ''' <summary>
        ''' The new calendar event of an appointment not yet sent.
        ''' </summary>
        Private Function CreateEventRequest(ByVal app As Appointment) As GoogleEventRequest
            Dim request As New GoogleEventRequest()
            request.start.DateTimeRaw = app.AppointmentDate
            request.end.DateTimeRaw = app.AppointmentEndDate
            If app.Done Then request.locked = True
            If Not String.IsNullOrEmpty(app.GoogleEventId) Then request.iCalUID = app.GoogleEventId
            request.location = app.Address

            Dim type As AppointmentType = CType(app.Type, AppointmentType)
            Dim debtor As DeptorDS.DeptorRow = GetAppointmentDeptor(app)
            Dim generated As String = AppointmentDescriptions.AppointmentTextBuilder.GetAppointmentText(app, debtor)
            ' A register appointment whose texts were edited is sent as an ordinary event.
            Dim isGenerated As Boolean = Not EfrsbTypes.Contains(type) OrElse
                (GetShortDescription(type, debtor) = app.ShortDescription AndAlso generated = app.Description)

            request.extendedProperties = New GoogleExtendedPropertiesContainer()
            request.extendedProperties.[private] = New Dictionary(Of String, Object)()
            Dim prop As GoogleExtendedProperties = request.extendedProperties.GetExtendedProperties(request.extendedProperties.[private])

            request.description = If(isGenerated, ConvertLinksToHtml(generated), app.Description)
            request.summary = BuildSummary(app, debtor, prop)
            If String.IsNullOrEmpty(prop.CreatedBy) Then prop.CreatedBy = AmaSource
            If isGenerated Then
                FillEventProperties(app, prop)
            Else
                prop.EventKind = "П"
                prop.EventSource = AmaSource
                FillDebtorProperties(prop, debtor)
            End If

            request.extendedProperties.SetExtendedProperties(request.extendedProperties.[private], prop)
            Return request
        End Function

        ''' <summary>
        ''' Writes an appointment changed here into its calendar event before the event is sent.
        ''' </summary>
        Private Sub UpdateGoogleEvent(ByVal app As Appointment, ByVal gEvent As GoogleEvent)
            Dim debtor As DeptorDS.DeptorRow = GetAppointmentDeptor(app)
            gEvent.start.DateTimeRaw = app.AppointmentDate
            gEvent.end.DateTimeRaw = app.AppointmentEndDate
            If app.Done Then gEvent.locked = True
            gEvent.location = app.Address

            If gEvent.extendedProperties Is Nothing Then gEvent.extendedProperties = New GoogleExtendedPropertiesContainer()
            If gEvent.extendedProperties.[private] Is Nothing Then gEvent.extendedProperties.[private] = New Dictionary(Of String, Object)()
            Dim prop As GoogleExtendedProperties = gEvent.extendedProperties.GetExtendedProperties(gEvent.extendedProperties.[private])

            Dim isEfrsbEvent As Boolean = EfrsbTypes.Contains(CType(app.Type, AppointmentType)) AndAlso EfrsbKinds.Contains(GetEventKind(gEvent))
            gEvent.description = If(isEfrsbEvent, ConvertLinksToHtml(AppointmentDescriptions.AppointmentTextBuilder.GetAppointmentText(app, debtor)), app.Description)
            prop.ProcedureName = String.Empty
            gEvent.summary = BuildSummary(app, debtor, prop)
            If String.IsNullOrEmpty(prop.CreatedBy) Then prop.CreatedBy = AmaSource
            If isEfrsbEvent Then FillEventProperties(app, prop)

            gEvent.extendedProperties.SetExtendedProperties(gEvent.extendedProperties.[private], prop)
        End Sub

        ''' <summary>
        ''' The short description, followed by the procedure in brackets unless it already names
        ''' the debtor (the form FindDuplicateAppointment and FillAppointment take apart).
        ''' </summary>
        Private Function BuildSummary(ByVal app As Appointment, ByVal debtor As DeptorDS.DeptorRow, ByVal prop As GoogleExtendedProperties) As String
            Dim shortText As String = If(app.ShortDescription, String.Empty)
            ' Without a debtor, or with an empty name, nothing is added (an empty name is in every text).
            If debtor IsNot Nothing Then
                Dim debtorName As String = If(debtor.IsnameNull(), String.Empty, debtor.name)
                Dim shortName As String = If(BO.DeptorBO.GetShortDebtorName(debtor), String.Empty)
                If Not shortText.Contains(shortName) AndAlso Not shortText.Contains(debtorName) Then FillProcedureName(app, prop)
            End If

            If String.IsNullOrEmpty(prop.ProcedureName) Then Return shortText
            Return String.Format("{0} ({1})", shortText, prop.ProcedureName)
        End Function

    End Class
End Namespace
