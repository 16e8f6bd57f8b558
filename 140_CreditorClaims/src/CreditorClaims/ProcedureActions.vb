' Merges a meeting filter and an optional debtor-name filter into one set of parameters and one
' WHERE clause. It also lets the user fill in a filter template through a dialog, and finds a
' named filter in a list.
Namespace CreditorClaims
Public Class CombinedFilterParams
    Inherits OBVEVO.Data.BaseFilterParams

    Public Sub New(ByVal ImportantMeetingFilter As GARTARO.Filters.Core.NamedCustomDBFilter, Optional ByVal FilterWherePrefix As String = " WHERE ")
        MyBase.New(ImportantMeetingFilter, FilterWherePrefix)
    End Sub
    Public Sub New(ByVal ImportantMeetingFilter As GARTARO.Filters.Core.NamedCustomDBFilter, ByVal DeptorNameFilter As GARTARO.Filters.Core.NamedCustomDBFilter, Optional ByVal FilterWherePrefix As String = " WHERE ")
        MyBase.New(ImportantMeetingFilter, FilterWherePrefix)
        If Not DeptorNameFilter Is Nothing Then
            Dim baseFilter As New OBVEVO.Data.BaseFilterParams(DeptorNameFilter, String.Empty)
            Me.FilterParams.AddRange(baseFilter.FilterParams)
            If Not String.IsNullOrEmpty(baseFilter.FilterWhere) Then
                If String.IsNullOrEmpty(Me.FilterWhere) Then
                    Me.FilterWhere = String.Format("{0}{1}", FilterWherePrefix, baseFilter.FilterWhere)
                Else
                    Me.FilterWhere = String.Format("{0} AND {1}", Me.FilterWhere, baseFilter.FilterWhere)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns True without showing the dialog when the filter has no field filters. Returns False
    ''' only when the dialog is cancelled.
    ''' </summary>
    Public Shared Function ShowFilterTemplateDialog(ByVal BaseFilter As GARTARO.Filters.Core.NamedCustomDBFilter, ByVal workspace As WorkspaceState) As Boolean
        If (BaseFilter.FieldFilters.Count <= 0) Then
            Return True
        End If

        Dim dialog As New GARTARO.Filters.GUI.FilterTemplateDialog(New GARTARO.Filters.GUI.FilterTemplateDialogArguments(BaseFilter, New OBVEVO.Data.FO.AMADataMap()))
        If dialog.ShowDialog(workspace.MainForm) = DialogResult.Cancel Then
            Return False
        End If
        Return True
    End Function
End Class

Public Class FilterLookup
    ''' <summary>
    ''' Returns the first filter whose Name equals name, or Nothing if none does. Because the loop
    ''' variable is typed, any list item that is not a NamedCustomDBFilter fails the cast.
    ''' </summary>
    Public Shared Function FindFilterByName(ByVal name As String, ByVal filters As IList) As GARTARO.Filters.Core.NamedCustomDBFilter
        For Each filter As GARTARO.Filters.Core.NamedCustomDBFilter In filters
            If filter.Name = name Then
                Return filter
            End If
        Next
        Return Nothing
    End Function
End Class
End Namespace
