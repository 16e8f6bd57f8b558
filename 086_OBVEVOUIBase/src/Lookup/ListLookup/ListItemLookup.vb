' Wraps a DataRow as a list entry whose ToString supplies its display text. Ordinary rows show the
' first visible column or a title formatted from all visible columns, while flagged rows show an
' empty string or a fixed create caption.
Namespace Lookup.ListLookup
Public Class ListItemLookup
    Public Property IsNewObject As Boolean

    Public Property IsEmptyRow As Boolean
    Public Property Item As DataRow

    Private ReadOnly displayCoumns() As String
    Private ReadOnly _formatTitle As String

    Public Sub New(ByVal row As DataRow, ByVal visibleColumns() As String, ByVal formatTitle As String)
        Item = row
        displayCoumns = visibleColumns
        _formatTitle = formatTitle
    End Sub

    Public Overrides Function ToString() As String
        Dim result As String

        ' If both flags are set, IsEmptyRow wins and the text is empty.
        If Not IsNewObject AndAlso Not IsEmptyRow Then
            If String.IsNullOrEmpty(_formatTitle) Then
                ' Without a format, only the first visible column is shown, so at least one column
                ' name is required.
                result = Item(displayCoumns(0)).ToString()
            Else
                ' DBNull values become empty strings before formatting; for example, "{0} ({1})"
                ' with Name "Bolt" and a null Code gives "Bolt ()".
                result = String.Format(_formatTitle, (From column As String In displayCoumns Select IIf(Not IsDBNull(Item(column)), Item(column), String.Empty)).ToArray())
            End If
        ElseIf IsEmptyRow Then
            result = String.Empty
        Else
            result = "Создать..."
        End If

        Return result
    End Function
End Class
End Namespace
