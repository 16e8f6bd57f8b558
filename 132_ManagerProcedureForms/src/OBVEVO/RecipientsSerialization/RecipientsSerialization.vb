' JSON shapes for outgoing-mail recipients, mapped with Newtonsoft attributes to the lower-camel
' or snake-case keys shown. RecipientsContentModel groups recipient lists, debtor data and
' procedure type into one payload, and the other classes describe single recipients.
Imports Newtonsoft.Json

Namespace OBVEVO.RecipientsSerialization

  Public Class DefaultRecipientsModel

    <JsonProperty("title")>
    Public Property Title As String

    <JsonProperty("address")>
    Public Property Address As String

    <JsonProperty("recipientType")>
    Public Property RecipientType As String

    <JsonProperty("value")>
    Public Property Value As String

    <JsonProperty("contact_id")>
    Public Property ContactId As String

  End Class

  Public Class RecipientContactModel

    <JsonProperty("title")>
    Public Property Title As String

    <JsonProperty("address")>
    Public Property Address As String

    <JsonProperty("contact_id")>
    Public Property ContactId As String

  End Class

  Public Class RecipientsModel

    ''' <summary>
    ''' Maps the "contact_id" key, as ContactId does in the other classes.
    ''' </summary>
    <JsonProperty("contact_id")>
    Public Property Contact_id As String

    <JsonProperty("title")>
    Public Property Title As String

    <JsonProperty("address")>
    Public Property Address As String

    <JsonProperty("senderName")>
    Public Property SenderName As String

    <JsonProperty("shortSenderName")>
    Public Property ShortSenderName As String

    <JsonProperty("mailOutNumber")>
    Public Property MailOutNumber As String

    ''' <summary>
    ''' The JSON key "docTitle" maps to RequestTitle, so the property name differs from the key.
    ''' </summary>
    <JsonProperty("docTitle")>
    Public Property RequestTitle As String

  End Class

  Public Class RecipientsContentModel

    ''' <summary>
    ''' The collections and DebtorInfo start as new instances, so a payload missing these keys still
    ''' leaves non-null values.
    ''' </summary>
    <JsonProperty("allTypesResponse")>
    Public Property AllTypesResponse As List(Of DefaultRecipientsModel) = New List(Of DefaultRecipientsModel)()

    <JsonProperty("debtorInfo")>
    Public Property DebtorInfo As OBVEVO.Domain.Debtor.DebtorData.DebtorFullInfo = New OBVEVO.Domain.Debtor.DebtorData.DebtorFullInfo()

    <JsonProperty("allCreditorResponse")>
    Public Property AllCreditorResponse As List(Of DefaultRecipientsModel) = New List(Of DefaultRecipientsModel)()

    <JsonProperty("procType")>
    Public Property ProcType As String

  End Class
End Namespace
