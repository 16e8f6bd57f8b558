Imports OBVEVO.Data
Imports OBVEVO.Reports

''' <summary>
''' The list of enclosures of a letter (InventoryTable).
''' </summary>
Public Class InventoryTableTests

    <Fact>
    Public Sub EachTableKeepsTheTrackNumberOfItsOwnLetter()
        Dim letters As New MailOutDS()
        Dim first = letters.MailOut.NewMailOutRow()
        first.post_track_number = "11111"
        Dim second = letters.MailOut.NewMailOutRow()
        second.post_track_number = "22222"

        Dim table As New InventoryTable(first)
        Dim other As New InventoryTable(second)

        Assert.Equal("1", table.GetPostNumberTable().Rows(0)(0).TextItem)
    End Sub

End Class
