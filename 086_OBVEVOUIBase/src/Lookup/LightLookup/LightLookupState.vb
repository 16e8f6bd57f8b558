' Holds the lookup form's state: the displayed Source table, the parallel ArrRows list of rows
' handed back to callers, the active filter, the grid settings and package rows. Selections are
' resolved by grid row index, first against ArrRows and otherwise against the grid's own data
' table.
Imports OBVEVO.Common.CS.USettings
Imports OBVEVO.Common.CS.UI.Grids

Namespace Lookup.LightLookup
Public Class LightLookupState : Inherits BaseState : Implements ILookupState
    Public Property Source As DataTable Implements ILookupState.Source

    Public ReadOnly Property IsCreate As Boolean
        Get
            Return FilterCurrent.IsCreateNewObject
        End Get
    End Property
    Public ReadOnly Property IsSelected As Boolean
        Get
            Return CurrentRow IsNot Nothing
        End Get
    End Property
    Public ReadOnly Property Controller As LightLookupController
        Get
            Return Lookup.Controller
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing when the grid has no current row; otherwise the row is mapped through
    ''' ReturnRowByIndex.
    ''' </summary>
    Public ReadOnly Property SelectItem As DataRow Implements ILookupState.SelectItem
        Get
            If CurrentRow Is Nothing Then Return Nothing
            Return ReturnRowByIndex(CurrentRow.Index)
        End Get
    End Property

    'Возвращает выбранные строки; при getIncludingAnalytics - строки пакета, если они есть
    Public ReadOnly Property SelectRows(getIncludingAnalytics As Boolean) As ArrayList Implements ILookupState.SelectRows
        Get
            ' Package rows are preferred only when requested and non-empty.
            If getIncludingAnalytics AndAlso PackageRows.Count > 0 Then
                Return PackageRows
            Else
                Dim res As New ArrayList()
                ' Returns Nothing if the grid reports no selection collection; otherwise returns a
                ' list, which may be empty.
                If Not IsNothing(Lookup.ContentViewGrid.Grid.SelectedRows) Then
                    For Each row As Xceed.Grid.DataRow In Lookup.ContentViewGrid.Grid.SelectedRows
                        res.Add(ReturnRowByIndex(row.Index))
                    Next
                    Return res
                End If
            End If

            Return Nothing
        End Get
    End Property


    Private ReadOnly Property Lookup As FormLightLookup
        Get
            Return View
        End Get
    End Property
    Private ReadOnly Property CurrentRow As Xceed.Grid.DataRow
        Get
            Return Lookup.ContentViewGrid.Grid.CurrentRow
        End Get
    End Property

    ''' <summary>
    ''' Reached through CurrentRow, so it needs the grid to have a current row.
    ''' </summary>
    Private ReadOnly Property Table As DataTable
        Get
            Return CurrentRow.GridControl.DataSource
        End Get
    End Property
    ''' <summary>
    ''' Cleared by the controller when an item is chosen.
    ''' </summary>
    Public ReadOnly Property PackageRows As New ArrayList
    Public ReadOnly Settings As LookupSettings

    Public ReadOnly FilterCurrent As LookupFilter
    ''' <summary>
    ''' Kept index-aligned with Source's rows.
    ''' </summary>
    Public ArrRows As New ArrayList
    Public GridInf As GridSettings

    ''' <summary>
    ''' FilterDefault takes priority; otherwise the first filter is used, or Nothing if there are no
    ''' filters. Multi-select settings allow extended selection, and single-select settings allow
    ''' one row.
    ''' </summary>
    Sub New(view As IView, settings As LookupSettings)
        MyBase.New(view)
        Me.Settings = settings
        If Me.Settings.FilterDefault Is Nothing Then
            Me.FilterCurrent = settings.Filters.FirstOrDefault()
        Else
            Me.FilterCurrent = Me.Settings.FilterDefault
        End If
        Lookup.ContentViewGrid.Grid.SelectionMode =
            CType(IIf(settings.IsMultiSelect, SelectionMode.MultiExtended, SelectionMode.One), SelectionMode)
    End Sub

    ''' <summary>
    ''' For example, with 3 entries in ArrRows, index 2 returns ArrRows(2), while index 3 falls back
    ''' to Table.Rows(3).
    ''' </summary>
    Private Function ReturnRowByIndex(index As Integer) As DataRow
        If ArrRows.Count > index Then
            Return CType(ArrRows(index), DataRow)
        Else
            Return Table.Rows(index)
        End If
    End Function
End Class
End Namespace
