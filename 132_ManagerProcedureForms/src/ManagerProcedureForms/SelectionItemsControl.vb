' Shows a grid with a leading checkbox column so the user can mark several rows of an existing set
' of data rows. LoadItems copies the requested fields of each source row into a new DataTable and
' builds matching column settings. It then loads the grid and wires checkbox-cell clicks to the
' controller. The state object keeps the source rows, the grid and the current grid row, and the
' controller changes the is_select values. Table row i is built from source row i, and
' SelectionItemsState.SelectionRows relies on that to map checked rows back to their sources.
Imports System.Windows.Forms
Imports Xceed.Grid
Imports Xceed.Selection
Imports Xceed.Grid.Editors
Imports Xceed.Grid.Collections

Imports OBVEVO.UIBase
Imports OBVEVO.Common.CS.USettings

Namespace ManagerProcedureForms
''' <summary>
''' Элемент управления списком с возможность множественного выбора.
''' </summary>
''' <remarks>Колонка is_select зарезревирована, содержит признак мультиселекта.</remarks>
Public Class SelectionItemsControl
    Inherits System.Windows.Forms.UserControl
    Implements IView

    ''' <summary>
    ''' Reserved name of the checkbox column that LoadItems adds first. A caller's GridColumnSpec
    ''' using the same field name would make DataTable.Columns.Add throw a duplicate-name error.
    ''' </summary>
    Public Const IsSelectColumnName As String = "is_select"

    ''' <summary>
    ''' Rebuilt by SetupColumns on every LoadItems call and then passed to ListItems.DataLoad.
    ''' </summary>
    Friend _gridSettings As GridSettings

    ''' <summary>
    ''' One-shot flag so the resize in ListItems_VisibleChanged runs only on the first visibility
    ''' change.
    ''' </summary>
    Private _columnsResized As Boolean

#Region " Private Properties "

    Private ParentController As SelectionItemsController
    Public ParentState As SelectionItemsState

#End Region

#Region " IView Members "

    Public Property Controller() As IController Implements IView.Controller
        Get
            Return Me.ParentController
        End Get
        Set(ByVal Value As IController)
            Me.ParentController = CType(Value, SelectionItemsController)
        End Set
    End Property

    Public Property State() As IState Implements IView.State
        Get
            Return Me.ParentState
        End Get
        Set(ByVal Value As IState)
            Me.ParentState = CType(Value, SelectionItemsState)
        End Set
    End Property

#End Region

    Public Sub New()
        MyBase.New()

        ' Этот вызов является обязательным для конструктора форм Windows.
        InitializeComponent()

        Me.ParentController = New SelectionItemsController(Me)
        Me.ParentState = New SelectionItemsState(Me, ListItems.Grid)

        OBVEVO.Analytics.GoogleAnalytics.Instance.SendScreen(Me.Text)
    End Sub

#Region " Public methods and properties "

    ''' <summary>
    ''' Загружаем данные в список элементов.
    ''' </summary>
    ''' <param name="sourceRows">Исходные строки, из которых загружаются данные.</param>
    ''' <param name="columnSpecs">Колонки.</param>
    ''' <remarks></remarks>
    Public Sub LoadItems(ByVal sourceRows As System.Data.DataRow(), ByVal columnSpecs() As GridColumnSpec)
        ' Stored so SelectionRows can return the caller's original rows rather than the copies
        ' shown in the grid.
        ParentState.SourceRows = sourceRows

        Dim dt As New DataTable
        dt.Columns.Add(SelectionItemsControl.IsSelectColumnName, GetType(Boolean))
        For Each column In columnSpecs
            dt.Columns.Add(column.FieldName, column.ColumnType)
        Next

        For Each row In sourceRows
            Dim selectionRow = dt.NewRow()
            ' Every row starts unchecked, whatever the source data holds.
            selectionRow(SelectionItemsControl.IsSelectColumnName) = False
            For Each column In columnSpecs
                ' Each source row must contain every spec's FieldName, or this indexer throws.
                selectionRow(column.FieldName) = row(column.FieldName)
            Next
            dt.Rows.Add(selectionRow)
        Next

        Dim columns As New List(Of GridColumnSpec)()
        ' The checkbox column has an empty caption and width 40, and its Boolean type makes
        ' SetupColumns build it as a checkbox column.
        columns.Add(New GridColumnSpec(SelectionItemsControl.IsSelectColumnName, String.Empty, GetType(Boolean), 40))
        For Each column In columnSpecs
            columns.Add(column)
        Next
        SetupColumns(columns.ToArray())

        ListItems.DataLoad(Me._gridSettings, ParentController, dt, True)

        ' Handlers are attached per cell, so only clicks on the is_select cell send the toggle
        ' command.
        For Each cellRow As Xceed.Grid.DataRow In ListItems.Grid.DataRows
            Dim selectCell As Cell = cellRow.Cells().Cast(Of Cell)().FirstOrDefault(Function(c) c.FieldName = SelectionItemsControl.IsSelectColumnName)
            If Not selectCell Is Nothing Then
                AddHandler selectCell.Click, AddressOf SelectionItem_Click
            End If
        Next
        AddHandler ListItems.VisibleChanged, AddressOf ListItems_VisibleChanged
    End Sub

#End Region

#Region " Private Methods "

    Private Sub ListItems_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not Me._columnsResized Then
            ParentController.DoCommand("ResizeCtrl")
            ' Clearing the current row also raises Grid_CurrentRowChanged, which sets the state's
            ' CurrentRow to Nothing, so no row counts as selected until the user picks one.
            ListItems.Grid.CurrentRow = Nothing
            Me._columnsResized = True
        End If
    End Sub

    ''' <summary>
    ''' Настраиваем колонки списка.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetupColumns(ByVal columnSpecs() As GridColumnSpec)
        ListItems.StartLoading()

        ' Keeps SelectionItemsState.CurrentRow in step with the grid, which ToggleCurrentSelection
        ' depends on.
        AddHandler ListItems.Grid.CurrentRowChanged, AddressOf Grid_CurrentRowChanged

        Me._gridSettings = New GridSettings("ListItems", "", "", False)

        For Each column In columnSpecs
            ' Boolean specs, including the is_select column, become checkbox columns, and every
            ' other type becomes an ordinary column.
            If column.ColumnType Is GetType(Boolean) Then
                OBVEVO.Common.CS.UI.Helpers.GridHelper.MakeBooleanColumn(Me._gridSettings, column.FieldName, column.Caption, column.Width, True, True)
            Else
                OBVEVO.Common.CS.UI.Helpers.GridHelper.MakeColumn(Me._gridSettings, column.FieldName, column.Caption, column.Width, True, True)
            End If
        Next

        ListItems.EndLoading()
    End Sub

    ''' <summary>
    ''' Mirrors the grid's current row into the state, storing Nothing when there is none.
    ''' </summary>
    Private Sub Grid_CurrentRowChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If ListItems.Grid.CurrentRow Is Nothing Then
            ParentState.CurrentRow = Nothing
        Else
            ParentState.CurrentRow = CType(ListItems.Grid.CurrentRow, Xceed.Grid.DataRow)
        End If
    End Sub

#End Region

#Region " Event Handlers "

    Private Sub SelectionItem_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ParentController.DoCommand(SelectionItemsController.CommandNames.SelectCurrentRowCommand)
    End Sub

#End Region

End Class
End Namespace
