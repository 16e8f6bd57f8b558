''' <summary>
''' The note of a pledge (140 PawnPropertiesForm, as the claim's pledges list opens it): a new next line number
''' replaces the auto tag "№N; " at the end of the note and keeps what the user wrote before it.
''' </summary>
Public Class PawnNoteTests

    <Fact>
    Public Sub ANewNextNumberKeepsTheUsersTextBeforeTheTag()
        Using form As New CreditorClaims.PawnPropertiesForm()
            Dim note = form.Controls.Find("txtNote", True).Single()
            note.Text = "Договор залога от 01.02.2023 №15; "
            form.Controls.Find("txtNumberLineNext", True).Single().Text = "16"
            Assert.Equal("Договор залога от 01.02.2023 №16; ", note.Text)
        End Using
    End Sub
End Class
