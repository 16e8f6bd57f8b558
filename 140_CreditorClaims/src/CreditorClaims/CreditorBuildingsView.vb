' Shows a creditor-buildings registry in a grid. Shared arrays supply the default columns and the
' single grouping, and the base view reads them through the overridden properties. The controller
' is always the one shared instance. Once the base has set up the view, InitView attaches two grid
' handlers. One colours each added row by its registry state. The other reassigns the comparer on
' the grouping column after every grouping change.
Imports OBVEVO.Common.CS.UI
Imports OBVEVO.Data
Imports UIBase = OBVEVO.UIBase

Namespace CreditorClaims
Public Class CreditorBuildingsView
    Inherits RegistryRequirementView

#Region " Public Fields "

    Public Const CreditorBuildingsGridName As String = "RegistryCreditorBuildings grid"

    ''' <summary>
    ''' Each entry gives a field name, caption and width, then two flags. Some entries also give a
    ''' column type, and the first two add ascending sort indices 0 and 1. Field names must match
    ''' the columns of the bound table.
    ''' </summary>
    Private Shared ARegistryCreditorBuildingsColumns() As Grids.ColumnInfo = _
        { _
            New Grids.ColumnInfo("number_line", "№", 40, True, True, Grids.GridColumnTypes.String, Xceed.Grid.SortDirection.Ascending, 0), _
          New Grids.ColumnInfo("creditor_no", "№ кредитора", 60, True, False, Grids.GridColumnTypes.String, Xceed.Grid.SortDirection.Ascending, 1), _
          New Grids.ColumnInfo("name_grid", "Кредитор", 500, True, True), _
          New Grids.ColumnInfo("_is_hist", "Погашено", 30, True, True, Grids.GridColumnTypes.Boolean), _
          New Grids.ColumnInfo("date_in", "Дата внесения", 120, True, True, Grids.GridColumnTypes.ShortDate), _
          New Grids.ColumnInfo("note", "Основание изменения", 150, True, False), _
            New Grids.ColumnInfo("_building_name", "Объект", 200, True, False)
        }

    ''' <summary>
    ''' Offers only one grouping choice, so users cannot pick another layout here.
    ''' </summary>
    Private Shared ARegistryCreditorBuildingsGrouping() As Grids.GroupingInfo = _
        {
            New Grids.GroupingInfo("Одним списком", "WithoutGroupingSettings")
        }

#End Region

    Public Sub New()
        MyBase.New(True)
    End Sub

    Public Overrides Property Controller() As UIBase.IController
        Get
            ' The getter always returns the shared RegistryCreditorBuildingsController instance;
            ' the setter's value goes to the base and is not read back here.
            Return RegistryCreditorBuildingsController.RegistryCreditorBuildingsControllerInstance
        End Get
        Set(ByVal value As UIBase.IController)
            MyBase.Controller = value
        End Set
    End Property

    Protected Overrides ReadOnly Property CurrentState() As GridViewState
        Get
            ' Builds a new state object around this view on every read, rather than caching one.
            Return New RegistryContentState(Me)
        End Get
    End Property

    Public Overrides ReadOnly Property ContentViewState() As GridViewState
        Get
            ' Throws if State is not the RegistryContentState that CurrentState builds.
            Return CType(Me.State, RegistryContentState)
        End Get
    End Property

    Public Overrides ReadOnly Property DefaultColumns() As IList
        Get
            Return ARegistryCreditorBuildingsColumns
        End Get
    End Property

    Public Overrides ReadOnly Property DefaultGroupColumn() As String
        Get
            Return "_building_name"
        End Get
    End Property

    Public Overrides ReadOnly Property GridName() As String
        Get
            Return CreditorBuildingsGridName
        End Get
    End Property

    Public Overrides ReadOnly Property DefaultGroups() As System.Collections.IList
        Get
            Return ARegistryCreditorBuildingsGrouping
        End Get
    End Property

    Private ReadOnly Property MyContentViewState() As RegistryContentState
        Get
            ' Returns State without an explicit cast, so an implicit narrowing conversion is used.
            ' It throws when State holds another GridViewState type.
            Return Me.State
        End Get
    End Property

    Protected Overrides Sub InitView()
        MyBase.InitView()

        ' AddHandler adds a new subscription on each call, so if InitView ran twice, each handler
        ' would fire twice per event.
        AddHandler ContentViewGrid.Grid.GroupingUpdated, AddressOf GroupingUpdatedhandler
        AddHandler ContentViewGrid.Grid.AddingDataRow, AddressOf AddingDataRowRegistryClaimBuildings
    End Sub

    Public Overrides Sub LoadInterface(ByVal WasConverted As Boolean)
        MyBase.LoadInterface(WasConverted)
        ' Swaps the cell viewer on the name column after the base load. The column name must exist
        ' in the default columns, or the lookup fails.
        ContentViewGrid.Grid.Columns("name_grid").CellViewer = New RegistryRowImageProvider
    End Sub

    Private Sub AddingDataRowRegistryClaimBuildings(ByVal sender As Object, ByVal e As Xceed.Grid.AddingDataRowEventArgs)
        ' Assumes the grid row index equals the row's position in the bound DataTable of
        ' CreditorRegistryRow; otherwise the wrong row is coloured or the cast throws.
        Dim lrow As CreditorRegistryDS.CreditorRegistryRow = CType(CType(ContentViewGrid.Grid.DataSource, DataTable).Rows(e.DataRow.Index), CreditorRegistryDS.CreditorRegistryRow)

        'Подсвечиваем строки красным
        If lrow._registry_state = 0 Then
            ' A registry state of exactly 0 gives black text. Any other value, such as 1 or -1,
            ' takes the theme grid line colour in the Else branch.
            e.DataRow.ForeColor = Color.Black
        Else
            e.DataRow.ForeColor = ThemeColors.GridLineColor
        End If
    End Sub

    Private Sub GroupingUpdatedhandler(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Uses DefaultGroupColumn by name, so "_building_name" must stay in the column list above.
        Me.ContentViewGrid.Grid.Columns.Item(Me.DefaultGroupColumn).DataComparer = New RegistryRequirementView.NumericSuffixComparer
    End Sub

End Class
End Namespace
