' Shows a budget's expense or income categories in an Xceed grid and lets the user add categories
' through a multi-select lookup or remove linked ones. LoadSettings fetches the data set, binds it
' and appends a placeholder row whose link text opens the lookup. As each grid row is added it
' gets click and styling handlers. BudgetRowState follows the grid's current row, and both the
' selection restore and the delete read it. ItemTypeId, BudgetId and AccountCategory are passed to
' the fetch, so set them before calling LoadSettings.
Imports OBVEVO.Common.CS.USettings
Imports OBVEVO.Common.CS.UI.Helpers
Imports OBVEVO.UIBase
Imports OBVEVO.Data
Imports OBVEVO.Common
Imports OBVEVO.UIBase.Lookup
Imports OBVEVO.UIBase.Lookup.LightLookup
Imports OBVEVO.Data.BO
Imports OBVEVO.Analytics

Namespace ManagerProcedureForms
Public Class BudgetSettingsView
    Implements IView

  Private Const ChooseText = "Выбрать..."
  Private Const DeleteText = "Удалить"

    ''' <summary>
    ''' Column layout built once in Init and reused by every DataLoad call.
    ''' </summary>
    Friend _gridSettings As GridSettings
    Public BudgetSettingsData As New BudgetSettingsDS
    Private _controller As BudgetSettingsController
    Private _state As BudgetRowState

    ''' <summary>
    ''' "I" selects the incomes lookup filter; any other value, including Nothing, selects expenses.
    ''' </summary>
    Private _accountCategory As String

    Public ItemTypeId As Guid = Guid.Empty
    Public BudgetId As Guid = Guid.Empty

    Public Property Controller() As IController Implements IView.Controller
        Get
            Return _controller
        End Get
        Set(ByVal value As IController)
            _controller = DirectCast(value, BudgetSettingsController)
        End Set
    End Property

    Public Property State() As IState Implements IView.State
        Get
            Return _state
        End Get
        Set(ByVal value As IState)
            _state = DirectCast(value, BudgetRowState)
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

        ' Этот вызов является обязательным для конструктора форм Windows Forms.
        InitializeComponent()

        ' Добавьте все инициализирующие действия после вызова InitializeComponent().
        _controller = New BudgetSettingsController(Me)
        _state = New BudgetRowState(Me)
        ' Init hooks up the grid events and defines the columns before any data is loaded.
        Init()

        GoogleAnalytics.Instance().SendScreen(Me.Text)
    End Sub

#Region " DataAccess Methods "

    Public Sub LoadSettings()
        BudgetSettingsList.StartLoading()

        ' Replaces the whole data set, so any rows added or removed earlier but not saved
        ' elsewhere are dropped here.
        Me.BudgetSettingsData = BudgetSettingsBO.GetSettings(ItemTypeId, BudgetId, AccountCategory, False)
        DataBindBudgetSettings()
        BudgetSettingsList.Grid.FixedHeaderRows.Clear()
        BudgetSettingsList.RefreshView()

        ' The state takes the refreshed grid's current row before the placeholder row is appended.
        _state.CurrentRow = BudgetSettingsList.Grid.CurrentRow
        AddNewRowBudgetSettings()
        BudgetSettingsList.EndLoading()
    End Sub

    ''' <summary>
    ''' The placeholder is marked by Guid.Empty. Because isBinding is False, its delete link stays
    ''' hidden. cildCategoryName_Click removes it and appends it again, so it remains the last row.
    ''' </summary>
    Private Sub AddNewRowBudgetSettings()
        Dim newRow As BudgetSettingsDS.BudgetSettingsRow

        newRow = BudgetSettingsData.BudgetSettings.NewRow
        newRow.category_name = ChooseText
        newRow.category_id = Guid.Empty
        newRow.isBinding = False

        BudgetSettingsData.BudgetSettings.AddBudgetSettingsRow(newRow)
    End Sub
#End Region

#Region " Private Methods "

    Private Sub Init()
        ' Grid
        AddHandler BudgetSettingsList.Grid.CurrentRowChanged, AddressOf BudgetSettingsList_CurrentRowChanged
        AddHandler BudgetSettingsList.Grid.AddingDataRow, AddressOf BudgetSettingsList_AddingDataRow

        BudgetSettingsList.Grid.SynchronizeDetailGrids = True

        _gridSettings = New GridSettings("BudgetSettingsList", "", "", True)

        GridHelper.MakeColumn(_gridSettings, "category_name", "Вид расхода", 450, True, True)
        ' binding_text shows the delete link. Whether it is visible is decided per row in
        ' BudgetSettingsList_AddingDataRow.
        GridHelper.MakeColumn(_gridSettings, "binding_text", DeleteText, 80, True, True)

    End Sub

    Private Sub DataBindBudgetSettings()
        ' The current category is remembered before DataLoad rebuilds the grid rows, so the
        ' selection can be restored by id afterwards.
        Dim currentCategoryId As Guid = Guid.Empty
        If Not _state.CurrentRow Is Nothing Then
            currentCategoryId = _state.CurrentExpense.category_id
        End If
        BudgetSettingsList.DataLoad(_gridSettings, _controller, BudgetSettingsData.BudgetSettings, True)

        ' An empty id means there was no current row, or the placeholder was current, so no
        ' selection is restored.
        If Not currentCategoryId = Guid.Empty Then CurrentExpenseChange(currentCategoryId)
    End Sub

    Private Sub CurrentExpenseChange(ByVal categoryId As Guid)
        For Each row As Xceed.Grid.DataRow In BudgetSettingsList.Grid.DataRows
            ' Treats the grid row Index as the row position in the bound table, so the grid order
            ' must match the table order.
            If DirectCast(BudgetSettingsList.Grid.DataSource, BudgetSettingsDS.BudgetSettingsDataTable)(row.Index).category_id = categoryId Then
                BudgetSettingsList.Grid.SelectedRows.Clear()
                BudgetSettingsList.Grid.SelectedRows.Add(row)
                ' Setting CurrentRow raises CurrentRowChanged, which updates _state.
                BudgetSettingsList.Grid.CurrentRow = row
                Exit For
            End If
        Next
    End Sub

#End Region

#Region " Control Events "

    Private Sub BudgetSettingsList_CurrentRowChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' Clearing the state on Nothing means later reads of CurrentRow see no selection instead
        ' of a stale row.
        If BudgetSettingsList.Grid.CurrentRow Is Nothing Then
            _state.CurrentRow = Nothing
            Exit Sub
        Else
            _state.CurrentRow = BudgetSettingsList.Grid.CurrentRow
        End If
    End Sub

    Private Sub BudgetSettingsList_AddingDataRow(ByVal sender As Object, ByVal e As Xceed.Grid.AddingDataRowEventArgs)
        Dim settingsRow As BudgetSettingsDS.BudgetSettingsRow
        settingsRow = BudgetSettingsData.BudgetSettings.Item(e.DataRow.Index)

        ' First throws if the binding_text column is missing; Init always defines it.
        Dim bindingCell As Xceed.Grid.Cell = DirectCast(e.DataRow, Xceed.Grid.CellRow).Cells.Cast(Of Xceed.Grid.Cell)().First(Function(cell) cell.FieldName = "binding_text")
        ' Only rows added through the lookup have isBinding True, so only they show the delete
        ' link.
        bindingCell.Visible = settingsRow.isBinding
        AddHandler DirectCast(bindingCell, Xceed.Grid.VisualGridElement).Click, AddressOf cildbinding_text_ButtonClick
        ' Both cells share one styling handler, which underlines the link texts.
        AddHandler bindingCell.ValueChanged, AddressOf category_name_ValueChanged

        Dim categoryCell As Xceed.Grid.Cell = DirectCast(e.DataRow, Xceed.Grid.CellRow).Cells.Cast(Of Xceed.Grid.Cell)().First(Function(cell) cell.FieldName = "category_name")
        AddHandler DirectCast(categoryCell, Xceed.Grid.VisualGridElement).Click, AddressOf cildCategoryName_Click
        AddHandler categoryCell.ValueChanged, AddressOf category_name_ValueChanged

    End Sub

    ''' <summary>
    ''' Cells whose value equals ChooseText or DeleteText are styled as blue underlined links. Any
    ''' other value, including Nothing or DBNull, gets regular black text.
    ''' </summary>
    Private Sub category_name_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim cell As Xceed.Grid.Cell
        cell = DirectCast(sender, Xceed.Grid.Cell)
        If Not IsDBNull(cell.Value) Then
            If Not cell.Value Is Nothing Then
                If CStr(cell.Value) = "Выбрать..." OrElse CStr(cell.Value) = "Удалить" Then
                    cell.Font = New System.Drawing.Font("Segoe UI", 10.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
                    cell.ForeColor = System.Drawing.Color.FromArgb(50, 137, 182)
                    Exit Sub
                End If
            End If
        End If
        cell.Font = New System.Drawing.Font("Segoe UI", 10.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        cell.ForeColor = System.Drawing.Color.Black
    End Sub

    Private Sub cildCategoryName_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' Only the placeholder cell reacts to a click; clicking an existing category name does
        ' nothing.
        If CStr(DirectCast(sender, Xceed.Grid.DataCell).Value) = "Выбрать..." Then
            Dim filter As LookupFilter = IIf(AccountCategory = "I", LFilters.CategoriesIncomes, LFilters.CategoriesExpences)
            Dim lookupForm As FormLightLookup = New FormLightLookup(New LookupSettings("Выбор вида", New LookupFilter() {filter}, TypeLookup.LightLookup) With {.IsMultiSelect = True})
            If lookupForm.ShowDialog(Me) = DialogResult.OK Then
                ' Each selected category is handled separately, so choosing B and C when the table
                ' is [A, placeholder] gives [A, B, placeholder] and then [A, B, C, placeholder].
                For Each selectedItem As Object In lookupForm.MyState.SelectRows(False)
                    Dim category As AccountDS.AccountCategoryRow
                    category = DirectCast(selectedItem, AccountDS.AccountCategoryRow)
                    ' Categories already in the table are skipped, which keeps category_id unique.
                    If BudgetSettingsData.BudgetSettings.Any(Function(row) row.category_id = category.category_id) <> True Then
                        ' First throws if no placeholder row is present; AddNewRowBudgetSettings
                        ' restores it after each addition.
                        BudgetSettingsData.BudgetSettings.Rows.Remove(BudgetSettingsData.BudgetSettings.First(Function(row) row.category_id = Guid.Empty))

                        Dim newRow As BudgetSettingsDS.BudgetSettingsRow
                        newRow = BudgetSettingsData.BudgetSettings.NewRow

                        newRow.itemtype_id = ItemTypeId
                        newRow.category_id = category.category_id
                        newRow.category_name = category.category_name
                        newRow.isBinding = True

                        BudgetSettingsData.BudgetSettings.AddBudgetSettingsRow(newRow)


                        AddNewRowBudgetSettings()
                    End If
                Next
            End If
        End If
    End Sub

    Private Sub cildbinding_text_ButtonClick(ByVal sender As Object, ByVal e As EventArgs)
        ' Removes the row the state reports as CurrentExpense, which is not taken from the sender
        ' of the click.
        BudgetSettingsData.BudgetSettings.Rows.Remove(_state.CurrentExpense)
    End Sub

#End Region

End Class
End Namespace
