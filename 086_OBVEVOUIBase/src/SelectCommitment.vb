''' <summary>
''' Wraps either a commitment data row or a "Создать..." placeholder as a list item that carries its
''' display text, text colour and column widths for a picker.
''' </summary>
Public Class SelectCommitment

    Public Property Item As System.Data.DataRow
    Public Property IsNewObject As Boolean
    Public Property CommitmentName As String
    Public Property CommitmentID As Guid
    Public Property VoteText As String

    Public Property ItemTextColor As String
    Public Property CommitmentWidth As Integer
    Public Property VoteWidth As Integer

    Private ReadOnly mVisibleColumns() As String

    Sub New(ByVal row As System.Data.DataRow, ByVal visibleColumns() As String, ByVal showVoteText As Boolean)
        Item = row
        ' visibleColumns is read by position: index 0 is the name, 1 a flag that marks a
        ' non-voting commitment, and 2 the Guid id.
        CommitmentName = row.Item(visibleColumns(0))
        VoteText = IIf(showVoteText AndAlso row.Item(visibleColumns(1)), "не голосует", String.Empty)
        CommitmentID = CType(row.Item(visibleColumns(2)), Guid)
        ItemTextColor = "#000000"
        ' Both layouts total 454: without vote text the name takes all 454, with it the name gets
        ' 394 and the vote label 60.
        CommitmentWidth = IIf(String.IsNullOrEmpty(VoteText), 454, 394)
        VoteWidth = IIf(String.IsNullOrEmpty(VoteText), 0, 60)
        mVisibleColumns = visibleColumns
    End Sub

    ''' <summary>
    ''' In the placeholder, Item stays Nothing, which is why ToString checks IsNewObject before
    ''' touching the row.
    ''' </summary>
    Sub New()
        IsNewObject = True
        CommitmentName = "Создать..."
        CommitmentID = Guid.Empty
        VoteText = String.Empty
        ItemTextColor = "#0000ff"
        CommitmentWidth = 454
        VoteWidth = 0
    End Sub

    Public Overrides Function ToString() As String
        If IsNewObject Then
            Return "Создать..."
        End If

        Return Item.Item(mVisibleColumns(0)).ToString
    End Function
End Class
