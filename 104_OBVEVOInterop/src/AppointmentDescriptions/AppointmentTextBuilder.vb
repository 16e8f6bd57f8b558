' Builds the multi-line text shown for an appointment that is tied to a debtor. GetAppointmentText
' dispatches on the appointment type. Trade appointments go to BuildTradeText, the four meeting
' types go to BuildMeetingText, and any other type, or a missing debtor, falls back to the
' appointment's own Description. Both builders look up extra details by converting the
' appointment's RefID with ConvertGuidToInt. They then append the debtor's short name, an optional
' message number with its link, and an optional case number with a case-card link from
' BuildCaseCardUrl.
Imports OBVEVO.Data
Imports System.Text


Namespace AppointmentDescriptions
    Friend Class AppointmentTextBuilder



        Public Shared Function GetAppointmentText(ByVal appointment As GARTARO.Domain.Appointment, ByVal debtor As DeptorDS.DeptorRow) As String
            Dim result As String
            ' Without a debtor row there is no name to put in the text, so the stored description
            ' is returned unchanged whatever the type.
            If debtor Is Nothing Then
                Return appointment.Description
            End If

            Select Case appointment.Type
                Case GARTARO.Domain.AppointmentType.EfrsbTrade
                    result = BuildTradeText(appointment, debtor)

                Case GARTARO.Domain.AppointmentType.EfrsbCreditorMeeting, GARTARO.Domain.AppointmentType.EfrsbWorkerMeeting, GARTARO.Domain.AppointmentType.EfrsbParticipantsBuildingMeeting, GARTARO.Domain.AppointmentType.EfrsbCommitteeMeeting
                    result = BuildMeetingText(appointment, debtor)

                Case Else
                    result = appointment.Description
            End Select

            Return result
        End Function

        Private Shared Function BuildCaseCardUrl(ByVal caseNumber As String) As String
            Dim arbitrLink = OBVEVO.Common.Settings.Instance.ALinkArbitr.TrimEnd("/"c)
            Return String.Format("{0}/Card?number={1}", arbitrLink, Uri.EscapeDataString(caseNumber))
        End Function

        Private Shared Function BuildMeetingText(ByVal appointment As GARTARO.Domain.Appointment, ByVal debtor As DeptorDS.DeptorRow) As String
            Dim builder As New StringBuilder
            Dim meeting = BO.ElrolorMessagesBO.GetMeetingInfo(OBVEVO.Common.Util.ConvertGuidToInt(appointment.RefID), Nothing)
            ' When no meeting details are found the result is an empty string, while the trade
            ' path still writes its heading and debtor name.
            If meeting Is Nothing Then
                Return String.Empty
            End If

            Dim debtorName = BO.DeptorBO.GetShortDebtorName(debtor)

            ' The heading depends on the type. For creditor and worker meetings, IsAbsentForm
            ' picks the absentee wording. A type not listed here adds no heading.
            Select Case appointment.Type
                Case GARTARO.Domain.AppointmentType.EfrsbCreditorMeeting
                    If meeting.IsAbsentForm Then
                        builder.AppendLine("Заочное собрание кредиторов по процедуре")
                    Else
                        builder.AppendLine("Собрание кредиторов по процедуре")
                    End If
                Case GARTARO.Domain.AppointmentType.EfrsbCommitteeMeeting
                    builder.AppendLine("Комитет кредиторов по процедуре")
                Case GARTARO.Domain.AppointmentType.EfrsbWorkerMeeting
                    If meeting.IsAbsentForm Then
                        builder.AppendLine("Заочное собрание работников и бывших работников по процедуре")
                    Else
                        builder.AppendLine("Собрание работников и бывших работников по процедуре")
                    End If
                Case GARTARO.Domain.AppointmentType.EfrsbParticipantsBuildingMeeting
                    builder.AppendLine("Собрание участников строительства (дольщиков) по процедуре")
            End Select

            ' Append rather than AppendLine: the name closes the heading block, and each later
            ' section opens with two line breaks, which leaves one blank line between sections.
            builder.Append(debtorName)

            If Not String.IsNullOrEmpty(meeting.MessageNumber) Then
                builder.AppendLine()
                builder.AppendLine()
                builder.AppendFormat("Из сообщения ЕФРСБ №{0}", meeting.MessageNumber)
                ' The EFRSB link is written only under a message number, so a URL without a number
                ' is dropped.
                If Not String.IsNullOrEmpty(meeting.EfrsbUrl) Then
                    builder.AppendLine()
                    builder.Append(meeting.EfrsbUrl)
                End If
            End If

            If Not String.IsNullOrEmpty(appointment.Casenumber) Then
                builder.AppendLine()
                builder.AppendLine()
                builder.AppendFormat("По делу №{0}:", appointment.Casenumber)
                builder.AppendLine()
                builder.Append(BuildCaseCardUrl(appointment.Casenumber))

            End If

            Return builder.ToString
        End Function


        Private Shared Function BuildTradeText(ByVal appointment As GARTARO.Domain.Appointment, ByVal debtor As DeptorDS.DeptorRow) As String
            Dim debtorName As String = BO.DeptorBO.GetShortDebtorName(debtor)
            Dim trade = BO.ElrolorMessagesBO.GetTradeInfo(OBVEVO.Common.Util.ConvertGuidToInt(appointment.RefID), Nothing)
            Dim builder As New StringBuilder

            builder.AppendLine("Торги по процедуре")
            builder.Append(debtorName)

            ' If no trade details are found, the text is just the heading and the debtor name. The
            ' case-number section sits inside this block, so it is omitted too.
            If trade IsNot Nothing Then
                If Not String.IsNullOrEmpty(trade.TradeType) Then
                    builder.AppendLine()
                    builder.AppendFormat("Вид торгов: {0}", trade.TradeType)
                End If
                If Not String.IsNullOrEmpty(trade.TradeSite) Then
                    builder.AppendLine()
                    builder.AppendFormat("Место проведения: {0}", trade.TradeSite)
                End If


                ' Unlike the meeting text, this section needs both the message number and the URL,
                ' or it is left out entirely.
                If Not String.IsNullOrEmpty(trade.MessageNumber) AndAlso Not String.IsNullOrEmpty(trade.EfrsbUrl) Then
                    builder.AppendLine()
                    builder.AppendLine()
                    builder.AppendFormat("Из сообщения ЕФРСБ №{0}", trade.MessageNumber)
                    builder.AppendLine()
                    builder.Append(trade.EfrsbUrl)
                End If


                If Not String.IsNullOrEmpty(appointment.Casenumber) Then
                    builder.AppendLine()
                    builder.AppendLine()
                    builder.AppendFormat("По делу  №{0}:", appointment.Casenumber)

                    Dim casenumUrl = BuildCaseCardUrl(appointment.Casenumber)
                    builder.AppendLine()
                    builder.Append(casenumUrl)
                End If
            End If
            Return builder.ToString
        End Function
    End Class
End Namespace
