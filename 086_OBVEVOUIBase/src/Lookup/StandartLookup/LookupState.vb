' Holds the state of a lookup form: its settings, the current and selectable filters, and the rows
' the user picked. It reads the grid of the FormLookup it was built with, so the view must be a
' FormLookup. Selection is resolved in a fixed order: a row picked from analytics wins over the
' grid, and in SelectRows the PackageRows collection wins over both when requested. Grid row
' indexes become DataRows through GetRow, which prefers the ArrRows list over the grid's
' DataTable.
Imports System.Data
Imports System.Drawing
Imports System.Windows.Forms
Imports OBVEVO.Common.CS.USettings
Imports OBVEVO.UIBase.Lookup.StandartLookup
Imports Xceed.UI

Namespace Lookup.StandartLookup
    Public Class LookupState
        Inherits BaseState
        Implements ILookupState

#Region "Properties"
        ''' <summary>
        ''' Фильтр по условию которое задано в аргументах при вызове формы выбора
        ''' </summary>
        Private _mSettingsRow As DataTable
        Public Settings As LookupSettings

        ''' <summary>
        ''' Текущий фильтр
        ''' </summary>
        Public FilterCurrent As LookupFilter

        ''' <summary>
        ''' Фильтры определенные при запуске из которых можно делать выбор
        ''' </summary>
        Public Filters As LookupFilter()
        ''' <summary>
        ''' Массив измененных строк, вместо хранения в Rows.Item("IS_MODIFY")
        ''' </summary>
        Public ArrRows As New ArrayList  ' Текущие строки
        ''' <summary>
        ''' Настройки из степвалуес включая и размеры форм и сортировку
        ''' </summary>
        Public GridInf As GridSettings

        ''' <summary>
        ''' Stores and returns the DataTable passed in; nothing else in this class reads the backing
        ''' field.
        ''' </summary>
        Property Source() As DataTable Implements ILookupState.Source
            Get
                Return _mSettingsRow
            End Get
            Set(ByVal Value As DataTable)
                _mSettingsRow = Value
            End Set
        End Property

        ' #### ### #### ### ##################### ### ### ### 
        '               Properties From Settings
        ' #### ### #### ### ##################### ### #### ### 
        Public ReadOnly Property TypeOfLookup() As TypeLookup
            Get
                Return Settings.TypeOfLookup
            End Get
        End Property

        Public ReadOnly Property IsCreate() As Boolean
            Get
                ' Requires FilterCurrent to be set; it stays Nothing when the settings hold no
                ' filters and no default.
                Return FilterCurrent.IsCreateNewObject
            End Get
        End Property

#End Region ' Properties
        Public Sub New(ByVal view As IView, ByVal settings As LookupSettings)
            MyBase.New(view)
            Me.Settings = settings

            ' Without a default the first filter becomes current; Filters is filled only when
            ' there are two or more, so with one or none it stays Nothing, and FilterCurrent is
            ' Nothing when the list is empty.
            If Settings.FilterDefault Is Nothing Then
                ' Если в списке фильтров больше одного, создаём самый первый
                If settings.Filters.Count > 1 Then
                    ' Если фильтров больше одного, то есть список Combo
                    Me.Filters = settings.Filters
                    Me.FilterCurrent = settings.Filters.FirstOrDefault()
                Else
                    Me.FilterCurrent = settings.Filters.FirstOrDefault()
                End If
            Else
                ' A default filter becomes current and the full list is kept, even when it has a
                ' single entry.
                Me.FilterCurrent = Settings.FilterDefault
                Filters = settings.Filters
            End If

            ' Multi-select settings allow extended selection, otherwise one row at a time;
            ' reaching the grid casts the view to FormLookup, so another view type throws here.
            Lookup.ContentViewGrid.Grid.SelectionMode = CType(IIf(settings.IsMultiSelect, SelectionMode.MultiExtended, SelectionMode.One), SelectionMode)
        End Sub

#Region "Properties from View"
        Private ReadOnly Property Lookup() As FormLookup
            Get
                Return CType(View, FormLookup)
            End Get
        End Property
        Public ReadOnly Property Controller() As LookupController
            Get
                Return CType(Lookup.Controller, LookupController)
            End Get
        End Property
        Public ReadOnly Property CurrentRow() As Xceed.Grid.DataRow
            Get
                Return CType(Lookup.ContentViewGrid.Grid.CurrentRow, Xceed.Grid.DataRow)
            End Get
        End Property
        Public ReadOnly Property Table() As DataTable
            Get
                ' Requires a current row; with none, reading Table throws.
                Return CType(CurrentRow.GridControl.DataSource, DataTable)
            End Get
        End Property
#End Region

        ''' <summary>
        ''' Выбранная строка из таблицы Аналитики
        ''' Необходимо, т.к. Lookup может вызываться из контактов и периодов, но нужна только для контактов
        ''' </summary>
        Public SelectItemAnalytics As DataRow = Nothing

        Public ReadOnly Property SelectItem() As DataRow Implements ILookupState.SelectItem
            Get
                ' A row chosen from analytics takes precedence over the grid's current row.
                If Not SelectItemAnalytics Is Nothing Then
                    Return SelectItemAnalytics
                End If
                If CurrentRow Is Nothing Then Return Nothing
                Return GetRow(CurrentRow.Index)
            End Get
        End Property

        Public ReadOnly Property SelectRows(ByVal getIncludingAnalytics As Boolean) As ArrayList Implements ILookupState.SelectRows
            Get
                ' Returns the PackageRows instance itself, not a copy, so callers that change the
                ' list change this state.
                If getIncludingAnalytics AndAlso PackageRows.Count > 0 Then
                    Return PackageRows
                End If
                Dim result As New ArrayList
                ' An analytics row yields a one-element list, ignoring any grid selection.
                If Not IsNothing(SelectItemAnalytics) Then
                    result.Add(SelectItemAnalytics)
                    Return result
                End If
                ' An empty selection yields an empty list; Nothing is returned only when the grid
                ' has no selected-rows collection.
                If Not IsNothing(Lookup.ContentViewGrid.Grid.SelectedRows) Then
                    For Each row As Xceed.Grid.DataRow In Lookup.ContentViewGrid.Grid.SelectedRows
                        result.Add(GetRow(row.Index))
                    Next
                    Return result
                End If
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Коллекция строк при сохранении интеграл помещает строки со всеми изменениями
        ''' </summary>
        Public ReadOnly Property PackageRows() As New ArrayList()

        Private Function GetRow(ByVal indexRow As Integer) As DataRow
            ' ArrRows is used while the index is within its count, otherwise the grid's DataTable:
            ' with three entries in ArrRows, index 2 comes from ArrRows and index 5 from
            ' Table.Rows(5); grid row order must match both lists.
            If ArrRows.Count > indexRow Then
                Return CType(ArrRows(indexRow), DataRow)
            Else
                Return Table.Rows(indexRow)
            End If
        End Function

        Public ReadOnly Property IsSelected() As Boolean
            Get
                ' True whenever the grid has a current row, even when SelectItem would return
                ' SelectItemAnalytics instead.
                Return CurrentRow IsNot Nothing
            End Get
        End Property
#Region "ILookupState"
        Private _searchInAnalytics As Boolean

        Public Property SearchInAnalytics As Boolean
            Get
                Return _searchInAnalytics
            End Get
            Set(ByVal value As Boolean)
                _searchInAnalytics = value
            End Set
        End Property
#End Region

    End Class
End Namespace
