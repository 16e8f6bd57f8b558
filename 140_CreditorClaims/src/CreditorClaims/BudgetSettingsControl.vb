' Shows the categories bound to one budget item type in a grid, and lets the user add categories
' through a multi-select lookup and remove bound ones. ReloadSettings fetches the rows from
' BudgetSettingsBO using ItemTypeId, ParentItemId and AccountCategory. It then binds them with the
' column layout built once in InitList, restores the earlier selection and appends a placeholder
' row. As each grid row is created, AddingPlusCellHandlers attaches click and styling handlers to
' its two cells. Grid selection is mirrored into the shared BudgetExpenseState, whose
' CurrentExpense the load and delete paths read.
Imports OBVEVO
Imports OBVEVO.Common.Alert
Imports Xceed.Grid
Imports OBVEVO.Data
Namespace CreditorClaims
Public Class BudgetSettingsControl
    Implements UIBase.IView

    ''' <summary>
    ''' Text of the placeholder row kept at the end of the list; a click on a category cell holding
    ''' exactly this value opens the lookup, and the value also selects the link styling.
    ''' </summary>
    Private Const PLUS As String = "Выбрать..."
    Private Const DELETE As String = "Удалить"


    Friend ListSettings As Common.CS.USettings.GridSettings
    Public BudgetData As New BudgetSettingsDS
    Private _controller As BudgetSettingsController
    Private _state As BudgetExpenseState

    Private _accountCategory As String

    ''' <summary>
    ''' ItemTypeId and ParentItemId filter GetSettings on reload; ItemTypeId is also written into
    ''' every row added from the lookup.
    ''' </summary>
    Public ItemTypeId As Guid = Guid.Empty

    Public ParentItemId As Guid = Guid.Empty

    Public Shadows Property Controller() As OBVEVO.UIBase.IController Implements OBVEVO.UIBase.IView.Controller
        Get
            Return _controller
        End Get
        Set(ByVal value As OBVEVO.UIBase.IController)
            _controller = DirectCast(value, BudgetSettingsController)
        End Set
    End Property
    Public Shadows Property State() As OBVEVO.UIBase.IState Implements OBVEVO.UIBase.IView.State
        Get
            Return _state
        End Get
        Set(ByVal value As OBVEVO.UIBase.IState)
            _state = DirectCast(value, BudgetExpenseState)
        End Set
    End Property

    Public Property AccountCategory() As String
        Get
            Return _accountCategory
        End Get
        Set(ByVal value As String)
            _accountCategory = value
        End Set
    End Property

    Public Sub New()

        ' Этот вызов является обязательным для конструктора.
        InitializeComponent()
        ' Controller and state are created before InitList and before any reload, because the grid
        ' handlers and LoadBudgetSettingsGridSetting read them.
        _controller = New BudgetSettingsController(Me)
        _state = New BudgetExpenseState(Me)
        Me.InitList()

        Analytics.GoogleAnalytics.Instance.SendScreen(Me.Text)

    End Sub

   
    ''' <summary>
    ''' StartLoading and EndLoading bracket the whole rebuild, so the placeholder row is added while
    ''' loading is still in progress.
    ''' </summary>
    Public Sub ReloadSettings()
        BudgetSettingsList.StartLoading()
        BudgetData = OBVEVO.Data.BO.BudgetSettingsBO.GetSettings(ItemTypeId, ParentItemId, AccountCategory, False)

        LoadBudgetSettingsGridSetting()
        BudgetSettingsList.Grid.FixedHeaderRows.Clear()

        BudgetSettingsList.RefreshView()

        ' Copies the grid's current row into state directly instead of relying on
        ' CurrentRowChanged after the rebind.
        _state.CurrentRow = DirectCast(BudgetSettingsList.Grid.CurrentRow, Xceed.Grid.DataRow)
        AddPlusRow()
        BudgetSettingsList.EndLoading()

    End Sub

    Private Sub AddPlusRow()
        ' A category_id of Guid.Empty marks the placeholder; ListPlusCell_Click finds it by that
        ' id, and isBinding False hides its delete cell.
        Dim row As BudgetSettingsDS.BudgetSettingsRow = DirectCast(BudgetData.BudgetSettings.NewRow(), BudgetSettingsDS.BudgetSettingsRow)
        row.category_name = PLUS
        row.category_id = Guid.Empty
        row.isBinding = False
        BudgetData.BudgetSettings.AddBudgetSettingsRow(row)
    End Sub

    Private Sub InitList()

        AddHandler BudgetSettingsList.Grid.CurrentRowChanged, AddressOf SelectedRowChanged
        AddHandler BudgetSettingsList.Grid.AddingDataRow, AddressOf AddingPlusCellHandlers
        BudgetSettingsList.Grid.SynchronizeDetailGrids = True

        ListSettings = New Common.CS.USettings.GridSettings("BudgetSettingsList", "", "", True)

        Common.CS.UI.Helpers.GridHelper.MakeColumn(ListSettings, "category_name", "Вид расхода", 450, True, True)
        Common.CS.UI.Helpers.GridHelper.MakeColumn(ListSettings, "binding_text", DELETE, 80, True, True)
    End Sub


    Private Sub LoadBudgetSettingsGridSetting()

        ' The old selection is read before DataLoad rebinds the grid and is restored by id
        ' afterwards; Guid.Empty means nothing to restore, so the placeholder is never reselected.
        Dim currenCategoryId As Guid = Guid.Empty
        If Not _state.CurrentRow Is Nothing Then
            currenCategoryId = _state.CurrentExpense.category_id
        End If

        BudgetSettingsList.DataLoad(ListSettings, _controller, BudgetData.BudgetSettings, True)

        If currenCategoryId <> Guid.Empty Then
            SetCurrentCategoryByID(currenCategoryId)
        End If
    End Sub

    Private Sub SetCurrentCategoryByID(ByVal categoryID As Guid)
        For Each row As Xceed.Grid.DataRow In BudgetSettingsList.Grid.DataRows
            ' The grid row index is used to index the bound data table, so this relies on grid
            ' rows and table rows keeping the same order.
            If DirectCast(BudgetSettingsList.Grid.DataSource, BudgetSettingsDS.BudgetSettingsDataTable).Item(row.Index).category_id = categoryID Then
                BudgetSettingsList.Grid.SelectedRows.Clear()
                BudgetSettingsList.Grid.SelectedRows.Add(DirectCast(row, Xceed.Grid.Row))
                BudgetSettingsList.Grid.CurrentRow = row
                Exit For
            End If
        Next
    End Sub

    Private Sub SelectedRowChanged(ByVal sender As Object, ByVal e As EventArgs)
        If BudgetSettingsList.Grid.CurrentRow Is Nothing Then
            _state.CurrentRow = Nothing
        Else
            _state.CurrentRow = DirectCast(BudgetSettingsList.Grid.CurrentRow, Xceed.Grid.DataRow)
        End If
    End Sub
    Private Sub AddingPlusCellHandlers(ByVal sender As Object, ByVal e As AddingDataRowEventArgs)
        ' The grid row index is mapped to the data row in the same way as in
        ' SetCurrentCategoryByID; both cells also get ListPlusCell_ValueChanged, so their styling
        ' follows their value.
        Dim dsRow As BudgetSettingsDS.BudgetSettingsRow = Me.BudgetData.BudgetSettings(e.DataRow.Index)
        Dim CommandPlusCellButton As Cell = DirectCast(e.DataRow, CellRow).Cells.Cast(Of Xceed.Grid.Cell).First(Function(p) p.FieldName = "binding_text")
        ' Only bound rows show the delete cell, so the placeholder, which has isBinding False,
        ' cannot be deleted.
        CommandPlusCellButton.Visible = dsRow.isBinding
        AddHandler DirectCast(CommandPlusCellButton, Xceed.Grid.VisualGridElement).Click, AddressOf Me.ListDeleteCell_Click
        AddHandler CommandPlusCellButton.ValueChanged, AddressOf ListPlusCell_ValueChanged
        
        Dim CommandPlusCell As Cell = DirectCast(e.DataRow, CellRow).Cells.Cast(Of Xceed.Grid.Cell).First(Function(p) p.FieldName = "category_name")
        AddHandler DirectCast(CommandPlusCell, Xceed.Grid.VisualGridElement).Click, AddressOf ListPlusCell_Click
        AddHandler CommandPlusCell.ValueChanged, AddressOf ListPlusCell_ValueChanged

    End Sub

    Private Sub ListPlusCell_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim cell As Cell = CType(sender, Cell)
        ' Cells whose value is PLUS or DELETE are drawn underlined in blue like a link; every
        ' other value, including DBNull and Nothing, reverts to regular black text.
        If Not IsDBNull(cell.Value) AndAlso Not cell.Value Is Nothing AndAlso _
        ((CType(cell.Value, String) = PLUS OrElse CType(cell.Value, String) = DELETE)) Then
            cell.Font = New Drawing.Font("Segoe UI", 10.25!, Drawing.FontStyle.Underline, Drawing.GraphicsUnit.Point, CType(204, Byte))
            cell.ForeColor = Color.FromArgb(50, 137, 182)

        Else
            cell.Font = New Drawing.Font("Segoe UI", 10.25!, Drawing.FontStyle.Regular, Drawing.GraphicsUnit.Point, CType(204, Byte))
            cell.ForeColor = Color.Black
        End If
    End Sub

    Private Sub ListPlusCell_Click(ByVal sender As Object, ByVal e As EventArgs)
        If CType(DirectCast(sender, DataCell).Value, String) = PLUS Then
            ' An AccountCategory of "I" picks the incomes filter; any other value, including
            ' Nothing, picks the expenses filter.
            Dim filter As UIBase.Lookup.LookupFilter = CType(IIf(Me.AccountCategory = "I", UIBase.Lookup.LFilters.CategoriesIncomes, UIBase.Lookup.LFilters.CategoriesExpences), UIBase.Lookup.LookupFilter)
            Dim Lookup As OBVEVO.UIBase.Lookup.LightLookup.FormLightLookup = New OBVEVO.UIBase.Lookup.LightLookup.FormLightLookup(New UIBase.Lookup.LookupSettings("Выбор вида", New UIBase.Lookup.LookupFilter() {filter}, UIBase.Lookup.TypeLookup.LightLookup) With {.IsMultiSelect = True})

            If Lookup.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                For Each id As Object In Lookup.MyState.SelectRows(False)
                    Dim row As AccountDS.AccountCategoryRow = CType(id, AccountDS.AccountCategoryRow)
                    ' Categories already in the table are skipped, so choosing the same category
                    ' twice adds it once.
                    If Me.BudgetData.BudgetSettings.Any(Function(p) p.category_id = row.category_id) Then
                    Else

                        ' The placeholder is removed and then re-added after each new row, which
                        ' keeps it last: from [A, PLUS], choosing B and C gives [A, B, PLUS] and
                        ' then [A, B, C, PLUS].
                        Me.BudgetData.BudgetSettings.Rows.Remove(Me.BudgetData.BudgetSettings.First(Function(p) p.category_id = Guid.Empty))
                        Dim newRow As BudgetSettingsDS.BudgetSettingsRow = DirectCast(Me.BudgetData.BudgetSettings.NewRow(), BudgetSettingsDS.BudgetSettingsRow)
                        newRow.itemtype_id = Me.ItemTypeId
                        newRow.category_id = row.category_id
                        newRow.category_name = row.category_name
                        newRow.isBinding = True

                        Me.BudgetData.BudgetSettings.AddBudgetSettingsRow(newRow)

                        AddPlusRow()
                    End If

                   
                Next

            End If
        End If
    End Sub

    Private Sub ListDeleteCell_Click(sender As Object, e As EventArgs)
        ' Removes the row that state reports as current, which is the row SelectedRowChanged last
        ' recorded, not necessarily the row owning the clicked cell.
        Me.BudgetData.BudgetSettings.Rows.Remove(Me._state.CurrentExpense)
    End Sub
End Class
End Namespace
