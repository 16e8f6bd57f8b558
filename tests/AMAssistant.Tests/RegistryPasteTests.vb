''' <summary>
''' The building-creditor register pasted from the clipboard (140 BuildingClipboardImporter with ImportRow): only the
''' first row is checked for all 41 columns, so a later row may be shorter; it is read, or flagged with HasError, and the
''' import goes on.
''' </summary>
Public Class RegistryPasteTests

    Private Shared Function Row(columns As Integer) As String
        Dim cells = Enumerable.Repeat(String.Empty, columns).ToArray()
        cells(0) = "1"
        If columns > 3 Then cells(3) = "Иванов Иван Иванович"
        Return String.Join(vbTab, cells)
    End Function

    <Fact>
    Public Sub Rows_shorter_than_the_template_are_read_or_flagged()
        Dim importRow = App.Messaging.ImportRow.ParseLine(Row(37))
        Assert.False(importRow.HasError)
        Assert.Equal("Иванов Иван Иванович", importRow.CreditorName)
        Assert.False(importRow.IsCoOwner)
        Assert.True(App.Messaging.ImportRow.ParseLine(Row(3)).HasError)
    End Sub
End Class
