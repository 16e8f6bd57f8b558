' Declares the JSON shapes exchanged with the hosted page. BuildViewModel builds a
' CreditorsNotificationContentModel, and GetViewContent serializes it; the model nests a
' PublishInfo holding the number and date as strings. CreditorContentPairPdf is what SaveAsManyPDF
' reads, one creditor and its own HTML per item.
Imports Newtonsoft.Json

Namespace ManagerProcedureForms
Partial Public Class CreditorsNotificationForm

    Private Class CreditorsNotificationContentModel

        <JsonProperty("должник")>
        Public DebtorInfo As OBVEVO.Domain.Debtor.DebtorData.DebtorFullInfo

        <JsonProperty("управляющий")>
        Public ManagerInfo As OBVEVO.Domain.Manager.ManagerData.ManagerFullInfo

        <JsonProperty("процедура")>
        Public ProcedureInfo As Object

        <JsonProperty("датаПриемаЗаявления")>
        Public AcceptApplicationDate As String

        <JsonProperty("публикация")>
        Public PublishInfo As PublishInfo

        ''' <summary>
        ''' BuildViewModel leaves this empty when the procedure's mask is null or blank.
        ''' </summary>
        <JsonProperty("mailOutMask")>
        Public MailOutMask As String


        <JsonProperty("подписьАУ")>
        Public ManagerSign As String

        <JsonProperty("isEmptyHeader")>
        Public IsEmptyHeader As Boolean

    End Class

    Private Class PublishInfo

        <JsonProperty("номер")>
        Public Number As String

        <JsonProperty("дата")>
        Public [Date] As String

    End Class

    Private Class CreditorContentPairPdf
        <JsonProperty("creditor")>
        Public CreditorInfo As OBVEVO.Domain.Search.ContactSearchResult

        <JsonProperty("content")>
        Public Content As String

    End Class

End Class
End Namespace
