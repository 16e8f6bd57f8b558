Imports System.Xml
Imports OBVEVO.Domain.Efrsb

Namespace BO

    ' The trade and meeting details of a loaded EFRSB message, for the calendar's texts
    ' (OBVEVO.Interop's GoogleCalendarSync and AppointmentTextBuilder).
    Partial Public NotInheritable Class ElrolorMessagesBO

        ''' <summary>The trade of an auction message; Nothing for another message or none.</summary>
        Public Shared Function GetTradeInfo(ByVal messageId As Integer, Optional ByVal transaction As IDbTransaction = Nothing) As TradeInfo
            Dim doc As XmlDocument = LoadBody(messageId, transaction)
            Dim auction As XmlElement = FindElement(doc, "Auction")
            If auction Is Nothing Then Return Nothing
            Return New TradeInfo() With {
                .EfrsbUrl = MessageUrl(doc), .TradeSite = ElementText(auction, "TradeSite"), .TradeDate = ElementDate(auction, "Date"),
                .EfrsbPublishDate = ElementDate(doc.DocumentElement, "PublishDate"), .TradeType = ElementText(auction, "TradeType"),
                .MessageNumber = ElementText(doc.DocumentElement, "Number")}
        End Function

        ''' <summary>The meeting of a meeting, committee, workers' or builders' meeting message; Nothing otherwise.</summary>
        Public Shared Function GetMeetingInfo(ByVal messageId As Integer, Optional ByVal transaction As IDbTransaction = Nothing) As MeetingInfo
            Dim doc As XmlDocument = LoadBody(messageId, transaction)
            Dim kinds As New Dictionary(Of String, MeetingType) From {
                {"Meeting", MeetingType.Creditor}, {"Committee", MeetingType.Committee},
                {"MeetingWorker", MeetingType.Worker}, {"MeetingPartBuild", MeetingType.ParticipantsBuilding}}
            For Each kind In kinds
                Dim meeting As XmlElement = FindElement(doc, kind.Key)
                If meeting Is Nothing Then Continue For
                Dim form As String = ElementText(meeting, "MeetingForm").ToLowerInvariant()
                Return New MeetingInfo() With {
                    .Type = kind.Value, .IsAbsentForm = form.Contains("absent") OrElse form.Contains("заоч"),
                    .MeetingSite = ElementText(meeting, "MeetingSite"), .MeetingDate = ElementDate(meeting, "MeetingDate"),
                    .EfrsbUrl = MessageUrl(doc), .MessageNumber = ElementText(doc.DocumentElement, "Number"),
                    .EfrsbPublishDate = ElementDate(doc.DocumentElement, "PublishDate")}
            Next
            Return Nothing
        End Function

        Private Shared Function LoadBody(ByVal messageId As Integer, ByVal transaction As IDbTransaction) As XmlDocument
            Dim body As Object = New BOQuery(transaction).Value("SELECT body FROM ElrolorMessages WHERE message_id = @p0", messageId)
            Dim doc As New XmlDocument()
            If body Is Nothing OrElse IsDBNull(body) OrElse String.IsNullOrWhiteSpace(CStr(body)) Then Return doc
            Try
                doc.LoadXml(CStr(body))
            Catch ex As XmlException
                Return New XmlDocument()
            End Try
            Return doc
        End Function

        Private Shared Function FindElement(ByVal node As XmlNode, ByVal name As String) As XmlElement
            If node Is Nothing Then Return Nothing
            Return TryCast(node.SelectSingleNode(".//*[local-name()='" & name & "']"), XmlElement)
        End Function

        Private Shared Function ElementText(ByVal node As XmlNode, ByVal name As String) As String
            Dim element As XmlElement = FindElement(node, name)
            Return If(element Is Nothing, String.Empty, element.InnerText.Trim())
        End Function

        Private Shared Function ElementDate(ByVal node As XmlNode, ByVal name As String) As Date
            Dim value As Date
            If Date.TryParse(ElementText(node, name), Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, value) Then Return value
            Return Date.MinValue
        End Function

        ''' <summary>The message's page in the register (the link the task cards open).</summary>
        Private Shared Function MessageUrl(ByVal doc As XmlDocument) As String
            Dim id As String = ElementText(doc.DocumentElement, "Guid")
            If String.IsNullOrEmpty(id) Then Return String.Empty
            Return String.Format("{0}/MessageWindow.aspx?ID={1}", OBVEVO.Common.Settings.Instance.FedresursLink, id)
        End Function

    End Class

End Namespace
