''' <summary>
''' Wraps a data row for a search list and builds its display text either from the first visible
''' column or from a composite format string.
''' </summary>
Public Class SelectSearch

    Public Property Item As System.Data.DataRow

    Private ReadOnly mVisibleColumns() As String
    Private ReadOnly formatTitle As String

    Sub New(ByVal row As System.Data.DataRow, ByVal visibleColumns() As String, ByVal formatTitle As String)
        Item = row
        Me.mVisibleColumns = visibleColumns

        Me.formatTitle = formatTitle
    End Sub

    Public Overrides Function ToString() As String
        If String.IsNullOrEmpty(Me.formatTitle) Then
            Return Item.Item(mVisibleColumns(0)).ToString
        Else
            ' Each column value fills a placeholder in column order, with DBNull shown as "_"; for
            ' example, format "{0} ({1})" with the values Main and null gives "Main (_)".
            Dim fields As New List(Of String)
            For Each column As String In mVisibleColumns
                If Not IsDBNull(Me.Item(column)) Then
                    fields.Add(Me.Item(column))
                Else
                    fields.Add("_")
                End If

            Next

            Return String.Format(Me.formatTitle, fields.ToArray)
        End If
    End Function
End Class
