' Shows a list of objects in a grid with an action toolbar, working with an ObjectListController
' that supplies the toolbar actions and an ObjectListViewState that holds the current list, row
' and item. LoadView runs ControllerInit and then InitView, and it has to run before LoadData or
' UpdateData, because InitView builds _gridSettings and hooks the row-change handler. LoadData
' stores a list in the state and displays it. UpdateData redraws the stored list and tries to
' reselect the state's CurrentItem, falling back to the first row. Subclasses supply columns, the
' grid name and the empty hook methods.
Imports OBVEVO.Common.CS.UI.Grids
Imports OBVEVO.Common.CS.USettings

Namespace CreditorClaims
Public Class ObjectListControl
    Implements OBVEVO.UIBase.IView

    ''' <summary>
    ''' Built in InitView from GridName and DefaultColumns and passed to every data load in
    ''' ShowData, so it stays Nothing until InitView has run.
    ''' </summary>
    Friend _gridSettings As GridSettings

    Private _controller As ObjectListController
    Private _state As ObjectListViewState

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Public Property Controller() As OBVEVO.UIBase.IController Implements OBVEVO.UIBase.IView.Controller
        Get
            Return _controller
        End Get
        Set(ByVal value As OBVEVO.UIBase.IController)
            ' CType throws if the value is not an ObjectListController, so only that controller
            ' type can drive this view.
            _controller = CType(value, ObjectListController)
        End Set
    End Property

    Public Property State() As OBVEVO.UIBase.IState Implements OBVEVO.UIBase.IView.State
        Get
            Return _state
        End Get
        Set(ByVal value As OBVEVO.UIBase.IState)
            _state = CType(value, ObjectListViewState)
        End Set
    End Property

    Protected ReadOnly Property ObjectListState() As ObjectListViewState
        Get
            Return CType(Me.State, ObjectListViewState)
        End Get
    End Property

    ''' <summary>
    ''' Nothing by default; subclasses return the columns that FillGridSettings writes into
    ''' _gridSettings.
    ''' </summary>
    Public Overridable ReadOnly Property DefaultColumns() As OBVEVO.Common.CS.UI.Grids.ColumnInfo()
        Get
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Name given to the GridSettings; a subclass overrides it to give its own grid a distinct
    ''' name.
    ''' </summary>
    Public Overridable ReadOnly Property GridName() As String
        Get
            Return "ObjectListGrid"
        End Get
    End Property

    Protected Overridable Sub InitView()
        ObjectListGrid.Grid.Columns.Clear()
        AddHandler ObjectListGrid.Grid.CurrentRowChanged, AddressOf CurrentRowChanged
        _gridSettings = New GridSettings(Me.GridName, "", "", True)

        OBVEVO.Common.CS.UI.Helpers.GridHelper.FillGridSettings(_gridSettings, Me.DefaultColumns)


        ActionToolbar.Items.Clear()
        ' The toolbar is rebuilt from the controller's ToolBarActions, so Controller must be set
        ' before LoadView calls this.
        OBVEVO.UIBase.ToolBarHelper.SetUpToolBar(Me.ActionToolbar, _controller.ToolBarActions, Me, (New OBVEVO.UIBase.IconList()).GetType())

    End Sub

    Protected Overridable Sub AdditionalGridSettings()

    End Sub

    ''' <summary>
    ''' Keeps the state's CurrentRow in step with the grid; each assignment there raises the toolbar
    ''' state-change event.
    ''' </summary>
    Private Sub CurrentRowChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If ObjectListGrid.Grid.CurrentRow Is Nothing Then
            _state.CurrentRow = Nothing
        Else
            _state.CurrentRow = CType(ObjectListGrid.Grid.CurrentRow, Xceed.Grid.DataRow)
        End If
    End Sub

    Protected Overridable Sub ControllerInit()
    End Sub

    Private Sub ShowData(ByVal DataSource As System.Collections.IList)
        ' Loading is bracketed by StartLoading and EndLoading, and AdditionalGridSettings runs
        ' afterwards so overrides see the loaded rows.
        ObjectListGrid.StartLoading()
        ObjectListGrid.DataLoad(_gridSettings, _controller, DataSource, False)
        ObjectListGrid.EndLoading()
        AdditionalGridSettings()
    End Sub

    Public Overridable Sub LoadData(ByVal DataSource As System.Collections.IList)
        Me.ObjectListState.CurrentDataSource = DataSource
        ShowData(DataSource)
        ' Whatever row the grid made current during loading is copied into the state, which also
        ' refreshes the toolbar.
        Me.ObjectListState.CurrentRow = CType(ObjectListGrid.Grid.CurrentRow, Xceed.Grid.DataRow)
    End Sub

    ''' <summary>
    ''' Object to reselect after UpdateData redraws the grid; it is set only in UpdateData.
    ''' </summary>
    Private _CurrentObject As Object

    Private Function FindCurrentRow() As Boolean
        If Not _CurrentObject Is Nothing Then
            If Not ObjectListState.CurrentDataSource Is Nothing Then
                ' Matches by list position: an item at index 2 of CurrentDataSource selects the
                ' DataRow whose Index is 2. If the item is no longer in the list, IndexOf gives
                ' -1, no row matches, and the function returns False.
                Dim itmIndex As Integer = ObjectListState.CurrentDataSource.IndexOf(_CurrentObject)
                For Each dr As Xceed.Grid.DataRow In Me.ObjectListGrid.Grid.DataRows
                    If dr.Index = itmIndex Then
                        SelectRow(dr)
                        Return True
                    End If
                Next
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Makes the row current and the only selected row; setting CurrentRow fires CurrentRowChanged,
    ''' which updates the state.
    ''' </summary>
    Public Sub SelectRow(ByVal ResultRow As Xceed.Grid.DataRow)
        Me.ObjectListGrid.Grid.CurrentRow = CType(ResultRow, Xceed.Grid.Row)
        Me.ObjectListGrid.Grid.SelectedRows.Clear()
        Me.ObjectListGrid.Grid.SelectedRows.Add(ResultRow)
    End Sub

    Private Sub SelectFirstRow()
        If ObjectListGrid.Grid.DataRows.Count > 0 Then
            SelectRow(ObjectListGrid.Grid.DataRows(0))
        Else
            ' With no rows there is nothing to select, so the state row is cleared directly, which
            ' still updates the toolbar.
            ObjectListState.CurrentRow = Nothing
        End If
    End Sub

    Public Overridable Sub LoadView()
        ControllerInit()
        InitView()
    End Sub

    ''' <summary>
    ''' Example: CurrentItem is the object at index 3; after the redraw, the row with Index 3
    ''' becomes current. If that object was removed, the first row is selected instead.
    ''' </summary>
    Public Overridable Sub UpdateData()

        If ObjectListState.CurrentDataSource Is Nothing OrElse _state.CurrentItem Is Nothing Then
            _CurrentObject = Nothing
        Else
            _CurrentObject = _state.CurrentItem
        End If

        ShowData(ObjectListState.CurrentDataSource)

        If Not FindCurrentRow() Then
            _CurrentObject = Nothing

            SelectFirstRow()
        End If
    End Sub

    Public Sub RemoveSelectedItems()

        Me.ObjectListGrid.Grid.BeginInit()

        ' Items are gathered from all selected rows before any removal, because removing from the
        ' list shifts later indexes. The items are then removed by value, not by position.
        Dim _ARows As New ArrayList
        For Each dt As Xceed.Grid.DataRow In Me.ObjectListGrid.Grid.SelectedRows
            _ARows.Add(ObjectListState.CurrentDataSource.Item(dt.Index))
        Next

        Me.ObjectListGrid.Grid.CurrentRow = ObjectListGrid.Grid.DataRows(0)
        Me.ObjectListGrid.Grid.DataSource = Nothing

        For Each itm As Object In _ARows
            ObjectListState.CurrentDataSource.Remove(itm)
        Next
        Me.ObjectListGrid.Grid.EndInit()

    End Sub

    Public Overridable Sub DoResize()

    End Sub

End Class
End Namespace
