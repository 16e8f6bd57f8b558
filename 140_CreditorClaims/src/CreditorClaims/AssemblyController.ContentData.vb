Imports System.Globalization
Imports Newtonsoft.Json
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Domain.CreditorMeetings

Namespace ManagerProcedureForms
    Partial Public Class AssemblyController

        Private Shared ReadOnly RuCulture As New CultureInfo("ru-RU")

        ''' <summary>
        ''' The content the meeting notice page fills its template with (IExternalMeetingNotification's
        ''' GetContentData): debtor, manager, procedure, the current meeting, the chosen participants,
        ''' the manager's signature when asked for, and the procedure's outgoing-mail mask.
        ''' </summary>
        Public Function GetContentData(participants As List(Of ModelMeetingParticipantForMeetingNotification),
                                       inBatch As Boolean, addManagerSignature As Boolean, addToRecords As Boolean) As String
            Dim procedureRow = ManagerProcedureBO.GetByManProcId(AMAState.ManProcId).ManagerProcedure(0)
            Dim signature As String = GetSignatureImageBase64(addManagerSignature)
            Dim model As New ModelForMeetingNotification With {
                .генерироватьПакетно = inBatch,
                .должник = DeptorBO.GetDebtorInfo(procedureRow.deptor_id),
                .управляющий = ManagerBO.GetManagerInfo(procedureRow.manager_id),
                .процедура = ManagerProcedureBO.GetManagerProcedureInfo(AMAState.ManProcId),
                .собрание = BuildMeetingContent(CurrentState.AssemblySourceCache),
                .выбранныеКредиторы = participants,
                .наличиеПодписи = Not String.IsNullOrEmpty(signature),
                .подписьАУ = signature,
                .добавитьВДелопроизводство = addToRecords,
                .mailOutMask = If(procedureRow.Ismask_mail_outNull(), String.Empty, procedureRow.mask_mail_out.Trim())}
            Return JsonConvert.SerializeObject(model)
        End Function

        ''' <summary>
        ''' Dates and times in the forms the model's fields name ("3 сентября 2020г. в 11час.00мин.",
        ''' a span on one day "3 сентября 2020г. с 10час.00мин. до 11час.00мин.", times "ЧЧ:ММ").
        ''' </summary>
        Private Shared Function BuildMeetingContent(meeting As GARTARO.Data.CS.CreditorMeeting.AssemblyAdapter) As ModelMeetingForMeetingNotification
            Return New ModelMeetingForMeetingNotification With {
                .повторноеСобрание = meeting.IsRepeatedMeeting,
                .датаСобрания = FormatMoment(meeting.AssemblyDate),
                .времяНачалаСобрания = meeting.AssemblyDate.ToString("HH:mm"),
                .датаРегистрации = FormatSpan(meeting.AssemblyRegBegin, meeting.AssemblyRegEnd),
                .времяНачалаРегистрации = meeting.AssemblyRegBegin.ToString("HH:mm"),
                .времяОкончанияРегистрации = meeting.AssemblyRegEnd.ToString("HH:mm"),
                .адресСобрания = meeting.АдресСобрания?.AddressString,
                .адресОзнакомленияСДокументами = meeting.AcquaintanceAddress?.AddressString,
                .датаОзнакомленияСДокументами = FormatSpan(meeting.AssemblyDocBegin, meeting.AssemblyDocEnd),
                .времяНачалаОзнакомленияСДокументами = meeting.AssemblyDocBegin.ToString("HH:mm"),
                .времяОкончанияОзнакомленияСДокументами = meeting.AssemblyDocEnd.ToString("HH:mm"),
                .количествоВопросовВПовестке = meeting.Вопросы.Count.ToString()}
        End Function

        Private Shared Function FormatMoment(value As DateTime) As String
            Return $"{value.ToString("d MMMM yyyy", RuCulture)}г. в {value.Hour}час.{value:mm}мин."
        End Function

        Private Shared Function FormatSpan(first As DateTime, last As DateTime) As String
            If first.Date <> last.Date Then Return $"{FormatMoment(first)} - {FormatMoment(last)}"
            Return $"{first.ToString("d MMMM yyyy", RuCulture)}г. с {first.Hour}час.{first:mm}мин. до {last.Hour}час.{last:mm}мин."
        End Function
    End Class
End Namespace
