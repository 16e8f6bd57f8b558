Imports OBVEVO.RecipientsSerialization

''' <summary>
''' The addressee text of a document (140 RecipientTextBuilder.BuildRecipientText, as RecipientsBuilder passes it the
''' chosen recipients as a list, and 132 RecipientsLetterBuilder.FormatRecipientsJson, as the action's document is
''' generated): a court whose name holds curly braces is written out as it is.
''' </summary>
<Collection("database")>
Public Class RecipientCourtNameTests
    Implements IDisposable

    Private ReadOnly _database As New SchemaDatabase()
    Private Const CourtName As String = "Арбитражный суд {города Москвы}"

    <Fact>
    Public Sub TheCourtFromAListOfRecipientsIsWrittenOut()
        Dim recipients As New List(Of RecipientsModel) From {New RecipientsModel With {.Title = "Суд", .SenderName = CourtName, .Address = "г. Москва"}}
        Dim text = CreditorClaims.RecipientTextBuilder.BuildRecipientText(Guid.NewGuid(), "system", recipients, True, True)
        Assert.StartsWith("<b>" & CourtName & "</b><br/>адрес: г. Москва", text)
    End Sub

    <Fact>
    Public Sub TheCourtFromTheLettersJsonIsWrittenOut()
        Dim json = "[{""title"":""Суд"",""senderName"":""" & CourtName & """,""address"":""г. Москва""}]"
        Dim text = New ManagerProcedureForms.RecipientsLetterBuilder(Guid.NewGuid(), "system", True, True).FormatRecipientsJson(json)
        Assert.StartsWith("<b>" & CourtName & "</b><br/>адрес: г. Москва", text)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _database.Dispose()
    End Sub
End Class
