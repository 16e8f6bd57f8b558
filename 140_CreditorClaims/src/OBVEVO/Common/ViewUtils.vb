Imports Xceed.Grid.Collections

Namespace OBVEVO.Common

    ''' <summary>
    ''' Helpers of the register views. The registers' summary panels put the text of the grid's
    ''' groups above their totals (QueueSumsInfo), the titles as the views' GroupAdded handlers
    ''' rewrote them with the group sums.
    ''' </summary>
    Public Module ViewUtils

        ''' <summary>The titles of the grid's groups and of their subgroups, in grid order, one a line.</summary>
        Public Function GetCopyAllGroupText(ByVal groups As ReadOnlyGroupList) As String
            Dim text As New System.Text.StringBuilder()
            AppendGroupTitles(groups, text)
            Return text.ToString()
        End Function

        Private Sub AppendGroupTitles(ByVal groups As ReadOnlyGroupList, ByVal text As System.Text.StringBuilder)
            For i As Integer = 0 To groups.Count - 1
                text.AppendLine(groups(i).Title)
                AppendGroupTitles(groups(i).Groups, text)
            Next
        End Sub

    End Module

End Namespace
