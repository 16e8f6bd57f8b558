' Shows creditor claims tied to buildings in a grid. It defines the default columns and the single
' "one list" grouping, takes its rows from ClaimContentState, and groups by the
' "_building_name_with_sum" column. Once the view is set up, it attaches two grid handlers. One
' greys out rows for inactive claims while rows are added. The other reapplies a numeric-suffix
' comparer to the group column each time the grouping changes.
Imports OBVEVO.Common.CS.UI
Imports OBVEVO.Data
Imports UIBase = OBVEVO.UIBase

Namespace CreditorClaims
Public Class ClaimBuildingsView
    Inherits RegistryRequirementView

#Region " Public Fields "

    ''' <summary>
    ''' GridName returns this name.
    ''' </summary>
    Public Const ClaimBuildingsGridName As String = "RegistryClaimBuildings grid"

    ''' <summary>
    ''' The default column set returned by DefaultColumns. Only number_line is given a sort,
    ''' ascending; the field names must match columns of the CreditorClaim table.
    ''' </summary>
    Private Shared ARegistryBuildingsColumns() As Grids.ColumnInfo = _
        {
            New Grids.ColumnInfo("number_line", "№", 30, True, True, Grids.GridColumnTypes.String, Xceed.Grid.SortDirection.Ascending, 0),
            New Grids.ColumnInfo("_creditor_no", "№ кредитора", 30, True, False),
            New Grids.ColumnInfo("claim_no", "№ требования", 30, True, False),
            New Grids.ColumnInfo("_have_group_id", "Совместное", 40, True, True, Grids.GridColumnTypes.Boolean),
            New Grids.ColumnInfo("_name", "Кредитор", 150, True, True),
            New Grids.ColumnInfo("building_info", "Жилое помещение", 300, True, True),
            New Grids.ColumnInfo("_is_hist", "Погашено", 30, True, True, Grids.GridColumnTypes.Boolean),
            New Grids.ColumnInfo("include", "Вкл", 30, True, False, Grids.GridColumnTypes.Boolean),
            New Grids.ColumnInfo("date_in", "Дата включения", 80, True, True, Grids.GridColumnTypes.ShortDate),
            New Grids.ColumnInfo("reason", "Основание включения", 300, True, True),
            New Grids.ColumnInfo("claim", "Основание требования", 300, True, False),
            New Grids.ColumnInfo("__exclude", "Иск.", 30, True, False, Grids.GridColumnTypes.Boolean),
            New Grids.ColumnInfo("exclude_date", "Дата исключения", 120, True, False, Grids.GridColumnTypes.ShortDate),
            New Grids.ColumnInfo("building_sum", "Уплачено", 90, True, False, Grids.GridColumnTypes.Currency),
            New Grids.ColumnInfo("building_rest", "Неисполненные обязательства", 90, True, False, Grids.GridColumnTypes.Currency),
            New Grids.ColumnInfo("note", "Основание изменения", 150, True, False),
            New Grids.ColumnInfo("comment", "Примечание", 200, True, True),
            New Grids.ColumnInfo("_building_name_with_sum", "Объект, сумма", 200, True, False)
        }

    ''' <summary>
    ''' The only grouping option, returned by DefaultGroups.
    ''' </summary>
    Private Shared ARegistryBuildingsGrouping() As Grids.GroupingInfo = _
        {
            New Grids.GroupingInfo("Одним списком", "WithoutGroupingSettings")
        }


#End Region

    Public Sub New()
        MyBase.New(True)
    End Sub

    ''' <summary>
    ''' The getter ignores whatever the setter stored: it always returns the shared instance held by
    ''' RegistryBuildingsController, while the setter writes to the base property.
    ''' </summary>
    Public Overrides Property Controller() As UIBase.IController
        Get
            Return RegistryBuildingsController.RegistryBuildingsControllerInstance
        End Get
        Set(ByVal value As UIBase.IController)
            MyBase.Controller = value
        End Set
    End Property

    ''' <summary>
    ''' Each read builds a new ClaimContentState tied to this view.
    ''' </summary>
    Protected Overrides ReadOnly Property CurrentState() As GridViewState
        Get
            Return New ClaimContentState(Me)
        End Get
    End Property

    ''' <summary>
    ''' State must be a ClaimContentState, otherwise the cast throws InvalidCastException.
    ''' </summary>
    Public Overrides ReadOnly Property ContentViewState() As GridViewState
        Get
            Return CType(Me.State, ClaimContentState)
        End Get
    End Property

    Public Overrides ReadOnly Property DefaultColumns() As IList
        Get
            Return ARegistryBuildingsColumns
        End Get
    End Property

    Public Overrides ReadOnly Property DefaultGroupColumn() As String
        Get
            ' This must match a key in ARegistryBuildingsColumns, because GroupingUpdatedhandler
            ' looks up the column by this name.
            Return "_building_name_with_sum"
        End Get
    End Property

    Public Overrides ReadOnly Property GridName() As String
        Get
            Return ClaimBuildingsGridName
        End Get
    End Property

    Public Overrides ReadOnly Property DefaultGroups() As System.Collections.IList
        Get
            Return ARegistryBuildingsGrouping
        End Get
    End Property

#Region " My functions "

    Private ReadOnly Property MyContentViewState() As ClaimContentState
        Get
            Return Me.State
        End Get
    End Property

#End Region

    ''' <summary>
    ''' The handlers are attached after base initialisation, which is when ContentViewGrid.Grid is
    ''' used.
    ''' </summary>
    Protected Overrides Sub InitView()
        MyBase.InitView()

        AddHandler ContentViewGrid.Grid.AddingDataRow, AddressOf AddingDataRowRegistryClaimBuildings
        AddHandler ContentViewGrid.Grid.GroupingUpdated, AddressOf GroupingUpdatedhandler
    End Sub

    Public Overrides Sub LoadInterface(ByVal WasConverted As Boolean)
        MyBase.LoadInterface(WasConverted)
        ' The cell viewers are set after the base has loaded the interface; each column name must
        ' exist in the grid, or the lookup fails.
        ContentViewGrid.Grid.Columns("number_line").CellViewer = New LinkedImageRowViewer
        ContentViewGrid.Grid.Columns("_name").CellViewer = New ClaimStatusRow
        ContentViewGrid.Grid.Columns("building_sum").CellViewer = New CenteredTextRow
        ContentViewGrid.Grid.Columns("building_rest").CellViewer = New CenteredTextRow
        ContentViewGrid.Grid.Columns("comment").CellViewer = New SingleLineTextRow
    End Sub

    ''' <summary>
    ''' The grid row's Index is used to find the source row in the DataTable, so the grid's row
    ''' order must match the table's row order.
    ''' </summary>
    Private Sub AddingDataRowRegistryClaimBuildings(ByVal sender As Object, ByVal e As Xceed.Grid.AddingDataRowEventArgs)
        'Подсвечиваем строки красным
        Dim lrowRegistry As CreditorRegistryDS.CreditorClaimRow = CType(CType(ContentViewGrid.Grid.DataSource, DataTable).Rows(e.DataRow.Index), CreditorRegistryDS.CreditorClaimRow)

        ' Every row starts black, so rows with no dimming condition keep the normal colour.
        e.DataRow.ForeColor = Color.Black

        ' A row is dimmed if the claim is not included, if it is a later version (root_id differs
        ' from claim_id), if it has an exclusion date, or if it is archived. For example, a claim
        ' with claim_id 5 and root_id 2 is dimmed even while it is included.
        If Not lrowRegistry.include OrElse lrowRegistry.root_id <> lrowRegistry.claim_id OrElse _
            Not lrowRegistry.Isexclude_dateNull OrElse lrowRegistry.is_archive Then
            e.DataRow.ForeColor = ThemeColors.GridLineColor
            Exit Sub
        End If
    End Sub

    Private Sub GroupingUpdatedhandler(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The comparer is set again after every grouping update, so group headers are always
        ' ordered by their numeric suffix.
        Me.ContentViewGrid.Grid.Columns.Item(Me.DefaultGroupColumn).DataComparer = New RegistryRequirementView.NumericSuffixComparer
    End Sub

End Class
End Namespace
