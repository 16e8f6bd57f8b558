' User control that copies caller-supplied rows into a new DataTable, adds a leading Boolean
' selection column, shows the table in the grid and routes clicks on selection cells to
' SelectionItemsController. The control owns the controller and a SelectionItemsState. Grid events
' keep the state's current row up to date, and the controller toggles flags in the table through
' that state. LoadItems has to be called after construction before any command has rows to act on.
Imports OBVEVO.Common.CS
Imports OBVEVO.Common.CS.UI.Helpers
Imports OBVEVO.UIBase
Imports OBVEVO.Common.CS.USettings

Namespace CreditorClaims
Public Class SelectionItemsControl
    Inherits System.Windows.Forms.UserControl
    Implements IView

    ''' <summary>
    ''' Name of the selection flag column that is put first in every loaded table. A configured
    ''' column with the same name makes Columns.Add throw DuplicateNameException.
    ''' </summary>
    Public Const IsSelectColumn As String = "is_select"

    Friend _gridSettings As GridSettings
    ''' <summary>
    ''' Becomes True on the first visibility change after loading, so the resize and row reset run
    ''' only once.
    ''' </summary>
    Private _loaded As Boolean

    Private _controller As SelectionItemsController
    Public SelectionState As SelectionItemsState

    ''' <summary>
    ''' The setter casts, so any other IController implementation throws InvalidCastException.
    ''' </summary>
    Public Property Controller() As IController Implements IView.Controller
        Get
            Return _controller
        End Get
        Set(ByVal Value As IController)
            _controller = CType(Value, SelectionItemsController)
        End Set
    End Property

    Public Property State() As IState Implements IView.State
        Get
            Return SelectionState
        End Get
        Set(ByVal Value As IState)
            SelectionState = CType(Value, SelectionItemsState)
        End Set
    End Property

    Public Sub New()

        MyBase.New()

        InitializeComponent()

        Controller = New SelectionItemsController(Me)
        ' The state gets the grid itself so it can read the table bound to the grid.
        SelectionState = New SelectionItemsState(Me, ListItems.Grid)

        OBVEVO.Analytics.GoogleAnalytics.Instance.SendScreen(Text)

    End Sub

    Public Sub LoadItems(ByVal sourceRows As DataRow(), ByVal columnInfos As ColumnInfo2())

        ' Kept so that SelectionRows can map table row positions back to the original rows. The
        ' copy loop below keeps the same order.
        SelectionState.SourceRows = sourceRows

        Dim data As DataTable = New DataTable()

        data.Columns.Add(IsSelectColumn, GetType(Boolean))

        Dim columns As List(Of ColumnInfo2)

        For Each configurationColumn As ColumnInfo2 In columnInfos
            ' Each configured column keeps its declared type. A name that is absent from a source
            ' row makes the indexer below throw.
            data.Columns.Add(configurationColumn.Name, configurationColumn.ColumnType)
        Next

        For Each incomingRow As DataRow In sourceRows

            Dim newRow As DataRow = data.NewRow()

            ' Every row starts unselected.
            newRow(IsSelectColumn) = False

            For Each configurationColumn As ColumnInfo2 In columnInfos
                newRow(configurationColumn.Name) = incomingRow(configurationColumn.Name)
            Next

            data.Rows.Add(newRow)
        Next

        columns = New List(Of ColumnInfo2)
        ' The selection column is 40 wide, has no caption and comes first. For example, two
        ' configured columns give three grid columns: is_select, then the two in the given order.
        columns.Add(New ColumnInfo2(IsSelectColumn, String.Empty, GetType(Boolean), 40))
        For Each configurationColumn As ColumnInfo2 In columnInfos
            columns.Add(configurationColumn)
        Next

        SetGridSettings(columns.ToArray)

        ListItems.DataLoad(_gridSettings, Controller, data, True)

        ' A click handler is attached to each row's selection cell, and rows without that cell are
        ' skipped.
        For Each row As Xceed.Grid.DataRow In ListItems.Grid.DataRows

            Dim cell = row.Cells.Cast(Of Xceed.Grid.Cell).FirstOrDefault(Function(c) c.FieldName = IsSelectColumn)
            If cell Is Nothing Then
                Continue For
            End If

            AddHandler cell.Click, AddressOf ColumnIsSelectCellClick
        Next

        AddHandler ListItems.VisibleChanged, AddressOf ListItemsVisibleChanged
    End Sub

    Private Sub ListItemsVisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not _loaded Then
            ' The column widths are adjusted, and then the current row is cleared so that no row
            ' starts as current.
            _controller.DoCommand("ResizeCtrl")

            ListItems.Grid.CurrentRow = Nothing

            _loaded = True
        End If
    End Sub

    Private Sub SetGridSettings(ByVal columnInfos As ColumnInfo2())
        ListItems.StartLoading()

        ' Keeps SelectionState.CurrentRow in step with the grid, and ToggleCurrentSelection
        ' depends on it.
        AddHandler ListItems.Grid.CurrentRowChanged, AddressOf GridCurrentRowChanged

        _gridSettings = New GridSettings(NameOf(ListItems), String.Empty, String.Empty, False)

        For Each configurationColumn As ColumnInfo2 In columnInfos
            ' Boolean columns, including is_select, are built with MakeBooleanColumn and all
            ' others with MakeColumn.
            If configurationColumn.ColumnType Is GetType(Boolean) Then
                GridHelper.MakeBooleanColumn(_gridSettings, configurationColumn.Name, configurationColumn.Caption, configurationColumn.Width, True, True)
            Else
                GridHelper.MakeColumn(_gridSettings, configurationColumn.Name, configurationColumn.Caption, configurationColumn.Width, True, True)
            End If
        Next

        ListItems.EndLoading()
    End Sub

    Private Sub GridCurrentRowChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If ListItems.Grid.CurrentRow Is Nothing Then
            SelectionState.CurrentRow = Nothing
        Else
            ' A current row that is not an Xceed data row makes this cast throw
            ' InvalidCastException.
            SelectionState.CurrentRow = CType(ListItems.Grid.CurrentRow, Xceed.Grid.DataRow)
        End If
    End Sub

    Private Sub ColumnIsSelectCellClick(ByVal sender As Object, ByVal e As System.EventArgs)
        _controller.DoCommand(SelectionItemsController.Commands.SelectCurrentRow)
    End Sub

End Class
End Namespace
