' Shows and edits the budget of one manager procedure in an Xceed grid, grouped into income,
' expense and deficit sections. The constructor loads the procedure, then loads or creates its
' budget and syncs the planned end date. It fills the header, builds the controller and State, and
' lays out the grid. After the grid is built, row-adding and cell handlers customise each row.
' Edits to a planned amount are validated when the cell is left, rolled up into the row's
' remaining amount, recalculated by the controller's "ReCalcSumm" command and saved. Handlers find
' the matching data row by using the grid row index (or State.CurrentRow.Index) as an index into
' _budgetItems.BudgetItem, so the grid rows and the dataset rows must stay in the same order.
#Region " Imports "

Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Data.DBCommon
Imports OBVEVO.UIBase
Imports Xceed.Grid
Imports OBVEVO.Common.CS.DataMap
Imports OBVEVO.Common.CS.UI.Helpers
Imports OBVEVO.Common.CS.USettings
Imports OBVEVO.Analytics

#End Region
Namespace ManagerProcedureForms
Partial Public Class BudgetForm
    Implements OBVEVO.UIBase.IView


#Region " Windows Form Designer generated code "


    ''' <summary>
    ''' Builds the designer components first, then sends a screen event named after the form's
    ''' current title to Google Analytics.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()

        GoogleAnalytics.Instance().SendScreen(Me.Text)
    End Sub

    ''' <summary>
    ''' The order matters: State.ManagerProcedureCache is set before the read-only check near the
    ''' end reads it. PrepareBudgetGrid runs last, after the header fields are filled.
    ''' </summary>
    Public Sub New(ByVal procedureId As Guid)
        Me.New()
        Me.AutoScaleDimensions = New SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = AutoScaleMode.Dpi

        ' Later lines read ManagerProcedure(0) from this dataset, so the procedure is assumed to
        ' exist.
        Dim procedureDs As ManagerProcedureDS = ManagerProcedureBO.GetByManProcId(procedureId)

        Me._procedureId = procedureId

        Me.m_BudgetDS = BudgetBO.GetByManProcId(Me._procedureId)

        ' When the procedure has no budget yet, one is created and reloaded by its new id, so
        ' Budget(0) exists from here on. Otherwise the first budget row is used and any further
        ' rows are ignored. Assigning _BudgetID sets the BudgetID auto-property through its
        ' backing field.
        If Me.m_BudgetDS.Budget.Count = 0 Then
            Me._BudgetID = BudgetBO.CreateByManProcID(Me._procedureId)
            Me.m_BudgetDS = BudgetBO.GetById(Me._BudgetID)
        Else
            Me._BudgetID = Me.m_BudgetDS.Budget.Item(0).budget_id
        End If

        BudgetItemBO.PrepareSystemType(Me.m_BudgetDS)

        Me.State = New BudgetItemState(Me)
        Me.m_Controller = New BudgetController(Me)

        Me.State.ManagerProcedureCache = procedureDs

        Me.PrepareWindow()

        Dim procedureRow As ManagerProcedureDS.ManagerProcedureRow = procedureDs.ManagerProcedure(0)

        ' The label width is captured before its text changes, so SetLocationProcedureInfo can
        ' shift the neighbouring controls by the difference.
        Dim oldWidth As Integer = Me.lblProcFullName.Size.Width

        Me.lblProcFullName.Text = procedureRow.p_name.ToUpper()

        ' A child procedure shows its parent's name instead of its own. Only in this case are the
        ' neighbouring controls realigned to the new label width.
        If Not procedureRow.Isp_parent_idNull() Then
            Dim parentDs As ProcedureDS = ProcedureBO.GetById(procedureRow.p_parent_id, Nothing, Nothing)
            Me.lblProcFullName.Text = parentDs.Procedure(0).name.ToUpper()
            Me.SetLocationProcedureInfo(oldWidth)
        End If

        ' The title is kept in _baseTitle so that RefreshBudgetItems can restore it later.
        Me._baseTitle = Me.Text + " — " + DeptorBO.GetDeptorName( _
            procedureRow.deptor_id, Nothing, Nothing)
        Me.Text = Me._baseTitle

        ' The start date prefers proc_start_resolute when it is set and falls back to
        ' procedure_start.
        If procedureDs.ManagerProcedure(0).Isproc_start_resoluteNull() Then
            Me.txtDateBegin.Text = procedureDs.ManagerProcedure(0).procedure_start.ToShortDateString
        Else
            Me.txtDateBegin.Text = procedureDs.ManagerProcedure(0).proc_start_resolute.ToShortDateString
        End If

        Dim tmpDate As Date = ManagerProcedureBO.GetDataForBudget(procedureDs)

        Me.txtDateEnd.Text = tmpDate.ToShortDateString

        ' The planned date is written back to the database only when it differs from the computed
        ' one, so an unchanged budget is not updated on every open.
        If Me.m_BudgetDS.Budget(0).date_planned <> tmpDate Then
            Me.m_BudgetDS.Budget(0).date_planned = tmpDate
            BudgetBO.Update(Me.m_BudgetDS)
        End If

        ' When no composition date is stored, the mask box keeps its designer text.
        If Not Me.m_BudgetDS.Budget(0).Isdate_compositionNull() Then
            Me.mtbDateModif.Text = Me.m_BudgetDS.Budget(0).date_composition.ToShortDateString
        End If

        ' For a read-only budget, the composition date box is locked as well as the grid cells.
        If OBVEVO.Data.AccessInspector.Instance.ReadOnlyBudget(Me.State.ManagerProcedureCache.ManagerProcedure(0)) Then
            Me.mtbDateModif.ReadOnly = True
        End If

        ' Инициализация таблицы
        Me.PrepareBudgetGrid()

    End Sub

#End Region

#Region " Поля "

    ''' <summary>
    ''' Holds the current grid row (kept in sync by Gridview1_CurrentCellChanged) and the cached
    ''' procedure dataset. The edit handlers read State.CurrentRow.Index to find the BudgetItem row
    ''' to save.
    ''' </summary>
    Public State As BudgetItemState = Nothing

    Public _procedureId As Guid

    Public _gridLayout As GridSettings

    ''' <summary>
    ''' Its BudgetItem rows are looked up by grid row index, so their order must match the order of
    ''' the grid's data rows.
    ''' </summary>
    Public _budgetItems As BudgetItemDS

    Private m_Controller As BudgetController = Nothing

    Private m_BudgetDS As BudgetDS

    Public _baseTitle As String

    ''' <summary>
    ''' Holds the last accepted text of the amount being edited. It is set on click and after each
    ''' accepted keystroke, and GridCellEditBox_DecimalsChanged uses it to revert a keystroke.
    ''' </summary>
    Private m_OldValue As String


#End Region

#Region " Свойства "

    Public Property Controller() As OBVEVO.UIBase.IController Implements OBVEVO.UIBase.IView.Controller
        Get
            Return Me.m_Controller
        End Get
        Set(ByVal value As OBVEVO.UIBase.IController)
            ' The setter casts to BudgetController, so assigning any other IController type throws
            ' InvalidCastException.
            Me.m_Controller = CType(value, BudgetController)
        End Set
    End Property

    Public Property ViewState() As OBVEVO.UIBase.IState Implements OBVEVO.UIBase.IView.State
        Get
            Return Me.State
        End Get
        Set(ByVal value As OBVEVO.UIBase.IState)
            Me.State = CType(value, BudgetItemState)
        End Set
    End Property

    ''' <summary>
    ''' The flag is read and written on BudgetItemBO through its type name, not on this form
    ''' instance.
    ''' </summary>
    Public Property FirstRun() As Boolean
        Get
            Return BudgetItemBO.DummyData
        End Get
        Set(ByVal value As Boolean)
            BudgetItemBO.DummyData = value
        End Set
    End Property

    Public ReadOnly Property Grid() As OBVEVO.UIBase.BaseXceedListControl
        Get
            Return Me.BudgetGrid
        End Get
    End Property

    ' Бюджет, с которым работаем
    Public Property BudgetID() As Guid = Guid.Empty

    ''' <summary>
    ''' While it is True, GridCellEditBox_TextChanged skips saving description edits.
    ''' </summary>
    Public Property m_Refresh() As Boolean = False

#End Region

#Region " Настройки "

    ''' <summary>
    ''' The default columns are built only when the stored "GridBudget" layout has no columns, so a
    ''' layout the user saved is kept as it is. Columns with width 0 are hidden helpers.
    ''' </summary>
    Private Sub PrepareGridSettings()

        Me._gridLayout = UserSettings.Instance.GetGridSettings("GridBudget", String.Empty, String.Empty)

        If Me._gridLayout Is Nothing Then
            Me._gridLayout = New GridSettings("GridBudget", String.Empty, String.Empty, True)
        End If

        If Me._gridLayout.Columns.Count = 0 Then

            GridHelper.MakeColumn(Me._gridLayout, "_name", "Статья", 120, True, True, Xceed.Grid.HorizontalAlignment.Center)
            GridHelper.MakeColumn(Me._gridLayout, "_expense", "Статьи бюджета", 0, True, False)
            GridHelper.MakeMoneyColumn(Me._gridLayout, "total_expense", "Запланировано", 50, True)
            GridHelper.MakeMoneyColumn(Me._gridLayout, "real_expense", "Учтено по факту", 50, True)
            GridHelper.MakeMoneyColumn(Me._gridLayout, "projected_expense", "Осталось до плана", 50, True)
            GridHelper.MakeColumn(Me._gridLayout, "description", "Примечание", 90, False, True, Xceed.Grid.HorizontalAlignment.Center)

            ' невидимки
            GridHelper.MakeColumn(Me._gridLayout, "budgetitem_id", "Индекс статьи", 0, True, False)
            GridHelper.MakeColumn(Me._gridLayout, "_is_total", "Индикатор итого", 0, True, False)

            GridHelper.AddGroupGridInfo(Me._gridLayout, "_expense")

            Me._gridLayout.GetColumnSettings("total_expense").Aligment = Xceed.Grid.HorizontalAlignment.Center
            Me._gridLayout.GetColumnSettings("real_expense").Aligment = Xceed.Grid.HorizontalAlignment.Center
            Me._gridLayout.GetColumnSettings("projected_expense").Aligment = Xceed.Grid.HorizontalAlignment.Center

            ' 3. Итоги в последнем разделе группировки
            Me._gridLayout.GetColumnSettings("_is_total").SortDirection = Xceed.Grid.SortDirection.Ascending
            Me._gridLayout.GetColumnSettings("_is_total").SortIndex = 0
            Me._gridLayout.GetColumnSettings("_expense").SortDirection = Xceed.Grid.SortDirection.Ascending
        End If

        Me.BudgetGrid.Grid.AllowCellNavigation = True

        ' Keeps State.CurrentRow in step with the grid, which the save handlers depend on.
        AddHandler Me.BudgetGrid.Grid.CurrentRowChanged, AddressOf Me.Gridview1_CurrentCellChanged

    End Sub

#End Region

#Region " Методы окна "

    ''' <summary>
    ''' Runs both in the constructor and on Load, and reapplies the size that
    ''' ManagerBudgetProps_Closed stored.
    ''' </summary>
    Private Sub PrepareWindow()
        Me.Width = OBVEVO.Common.Settings.Instance.ABudgetWindowWidth
        Me.Height = OBVEVO.Common.Settings.Instance.ABudgetWindowHeight
    End Sub


    ''' <summary>
    ''' Runs the controller's "Refresh" command before building the edit and view toolbars from the
    ''' controller's action lists. Enabled states are set only after the toolbar buttons exist.
    ''' </summary>
    Private Sub ManagerBudgetProps_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.PrepareWindow()
        Me.Controller.DoCommand("Refresh")


        ToolBarHelper.SetUpToolBar( _
            Me.toolBarBudget, _
            Me.m_Controller.EditActions, _
            Me, _
            New IconList().GetType())


        ToolBarHelper.SetUpToolBar( _
            Me.rightToolBarBudget, _
            Me.m_Controller.ViewActions, _
            Me, _
            New IconList().GetType())


        ToolBarHelper.ChangeEnabledAndChecket(Me.toolBarBudget, Me)

        ' When DatePicker2 starts beyond the form's width, the composition date label moves down
        ' 30 pixels and the panel grows by the height of the date box.
        If Me.DatePicker2.Left > Me.Width Then
            Me.lblDateModif.Left = Me.lblDateModif.Left
            Me.lblDateModif.Top = Me.lblDateModif.Top + 30
            Me.Panel3.Height += mtbDateModif.Height
        End If


    End Sub

    ''' <summary>
    ''' Stores the final size so that the next PrepareWindow call reopens the form at that size.
    ''' </summary>
    Private Sub ManagerBudgetProps_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed

        OBVEVO.Common.Settings.Instance.ABudgetWindowHeight = Me.Height
        OBVEVO.Common.Settings.Instance.ABudgetWindowWidth = Me.Width

    End Sub

#End Region

#Region " Методы таблицы "

    ''' <summary>
    ''' The row and group handlers are attached before the layout is applied, so every row and group
    ''' created from then on gets customised.
    ''' </summary>
    Private Sub PrepareBudgetGrid()

        AddHandler Me.BudgetGrid.Grid.AddingDataRow, AddressOf Me.Grid_AddingDataRow

        AddHandler Me.BudgetGrid.Grid.GroupAdded, AddressOf Me.Grid_GroupAdded

        Me.PrepareGridSettings()

        If Me.BudgetGrid.Grid.FixedHeaderRows.Count > 0 Then
            Me.BudgetGrid.Grid.FixedHeaderRows(0).Height = 34
        End If

    End Sub

    ''' <summary>
    ''' Group headers cannot be collapsed, and a double-click expands the group again. Income and
    ''' expense titles are replaced by their descriptions, and the deficit group shows no title.
    ''' </summary>
    Private Sub Grid_GroupAdded(ByVal sender As Object, ByVal e As Xceed.Grid.GroupAddedEventArgs)

        Dim headerRow As CustomGroupManagerRow = CType(e.Group.HeaderRows(0), CustomGroupManagerRow)
        headerRow.IsEnableGroupsCollapsed = False
        headerRow.Font = New Font("Segoe UI", 12.75!, FontStyle.Bold)

        Select Case e.Group.Title

            Case BudgetItemExpense.Income
                e.Group.Title = CodeAndDescriptionAttribute.GetDescription(BudgetItemExpense.Income)
            Case BudgetItemExpense.Outcome
                e.Group.Title = CodeAndDescriptionAttribute.GetDescription(BudgetItemExpense.Outcome)
            Case BudgetItemExpense.Deficit
                e.Group.Title = String.Empty
        End Select

        AddHandler headerRow.DoubleClick, AddressOf Me.Group_DoubleClick

    End Sub

    Private Sub Group_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)
        CType(sender, CustomGroupManagerRow).ParentGroup.Collapsed = False
    End Sub

    ''' <summary>
    ''' Each row is customised first, and then total rows are drawn in bold. The total flag is found
    ''' by using the grid row index into _budgetItems.
    ''' </summary>
    Private Sub Grid_AddingDataRow(ByVal sender As Object, ByVal e As Xceed.Grid.AddingDataRowEventArgs)

        Me.CustomizeBudgetItemRow(e.DataRow)

        If Me._budgetItems.BudgetItem(e.DataRow.Index)._is_total Then
            e.DataRow.Font = New Font("Segoe UI", 11.0F, FontStyle.Bold)
        End If

    End Sub

    ''' <summary>
    ''' Sorting is turned off for every column except _expense and _is_total, which the grouping and
    ''' the total ordering rely on. Description cells save on every value change. Planned-amount
    ''' cells are right-aligned, enter edit on click, validate and recalculate when editing is left,
    ''' and check the format and decimal places as the user types.
    ''' </summary>
    Private Sub CustomizeBudgetItemRow(ByVal row As Xceed.Grid.DataRow)

        For Each Cell As Cell In CType(row, CellRow).Cells

            Cell.ParentColumn.CanBeSorted = False

            Select Case Cell.FieldName
                Case "description"
                    Cell.ReadOnly = OBVEVO.Data.AccessInspector.Instance.ReadOnlyBudget(Me.State.ManagerProcedureCache.ManagerProcedure(0))

                    AddHandler Cell.ValueChanged, AddressOf Me.GridCellEditBox_TextChanged
                    AddHandler Cell.Click, AddressOf Me.Grid_CellClick
                Case "total_expense"
                    Cell.ReadOnly = OBVEVO.Data.AccessInspector.Instance.ReadOnlyBudget(Me.State.ManagerProcedureCache.ManagerProcedure(0))

                    Dim editor As Xceed.Grid.Editors.GridTextBox = CType(Cell.CellEditor, Xceed.Grid.Editors.GridTextBox)

                    editor.TextAlign = System.Windows.Forms.HorizontalAlignment.Right

                    ' A total row's planned amount is always read-only, even when the budget
                    ' itself is editable.
                    If CBool(Cell.ParentRow.Cells.Cast(Of Cell)().First(Function(c As Cell) c.FieldName = "_is_total").Value) Then
                        Cell.ReadOnly = True
                    End If

                    AddHandler Cell.Click, AddressOf Me.Grid_CellClick

                    AddHandler Cell.EditLeft, AddressOf Me.OnCellEditLeft

                    AddHandler Cell.CellEditor.Control.TextChanged, AddressOf Me.GridCellEditBox_TextChanged2

                    AddHandler editor.TextChanged, AddressOf Me.GridCellEditBox_DecimalsChanged

                Case "_expense", "_is_total"
                    Cell.ParentColumn.CanBeSorted = True
            End Select

        Next

    End Sub

    ''' <summary>
    ''' AcceptChanges runs first because DataRow.SetModified works only on an Unchanged row. The row
    ''' is then reported as Modified, not Added, when the items are saved.
    ''' </summary>
    Private Sub GridCellEditBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        If Not Me.m_Refresh Then
            Dim itemRow As BudgetItemDS.BudgetItemRow = Me._budgetItems.BudgetItem(Me.State.CurrentRow.Index)

            itemRow.AcceptChanges()
            itemRow.SetModified()

            Me.Save()
        End If

    End Sub

    ''' <summary>
    ''' A cell passes if its text parses as currency or the cell is read-only. On a non-total row
    ''' the value must also be zero or more. The result is stored in Tag. For example, -5 on an item
    ''' row fails and turns red, while -5 on a total row passes. Total rows always get the normal
    ''' window colour.
    ''' </summary>
    Public Function ValidateCell(ByVal cell As DataCell) As Boolean
        Dim isValid As Boolean = Me.CheckMoney(cell.Value.ToString()) Or cell.ReadOnly

        If isValid Then
            If isValid Then
                Dim rowCells As IEnumerable(Of DataCell) = cell.ParentRow.Cells.Cast(Of DataCell)()

                If Not CBool(rowCells.First(Function(c As DataCell) c.FieldName = "_is_total").Value) Then
                    isValid = 0D <= CDec(cell.Value)
                End If
            End If
        End If

        cell.Tag = isValid

        If Not isValid Then
            Dim rowCells As IEnumerable(Of DataCell) = cell.ParentRow.Cells.Cast(Of DataCell)()

            If Not CBool(rowCells.First(Function(c As DataCell) c.FieldName = "_is_total").Value) Then
                cell.BackColor = OBVEVO.Common.CS.ValidationContext.GetBadValueColor()
                Return isValid
            End If
        End If

        cell.BackColor = System.Drawing.SystemColors.Window

        Return isValid
    End Function

    ''' <summary>
    ''' Colours the editor as the user types, using the same currency parse as CheckMoney, without
    ''' changing the value.
    ''' </summary>
    Private Sub GridCellEditBox_TextChanged2(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim txt As Xceed.Grid.Editors.GridTextBox = CType(sender, Xceed.Grid.Editors.GridTextBox)

        If Not Me.CheckMoney(txt.Text.ToString()) Then
            txt.BackColor = OBVEVO.Common.CS.ValidationContext.GetBadValueColor()
        Else
            txt.BackColor = System.Drawing.SystemColors.Window
        End If

    End Sub

    ''' <summary>
    ''' Read-only cells and cells already in edit are ignored. Otherwise the current text is kept in
    ''' m_OldValue before editing starts, so the first bad keystroke can be undone.
    ''' </summary>
    Private Sub Grid_CellClick(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim cell As Xceed.Grid.Cell = CType(sender, Xceed.Grid.Cell)

        If cell.ReadOnly = True Then
            Exit Sub
        End If

        If cell.IsBeingEdited = True Then
            Exit Sub
        End If

        m_OldValue = cell.Value.ToString

        If TypeOf cell.Value Is Decimal Then
            If CType(cell.Value, Decimal) = 0 Then
                cell.Value = IIf(CType(cell.Value, Decimal) = 0, 0, cell.Value)
            End If
        End If


        cell.EnterEdit()
    End Sub

    ''' <summary>
    ''' Allows at most two digits after the first comma. Typing "5" into "12,34" gives "12,345", so
    ''' the text reverts to "12,34" and the caret moves back one place, from 6 to 5. Reassigning
    ''' Text raises TextChanged again, and this handler then checks the reverted text.
    ''' </summary>
    Private Sub GridCellEditBox_DecimalsChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim txt As Xceed.Grid.Editors.GridTextBox = CType(sender, Xceed.Grid.Editors.GridTextBox)

        Dim isValid As Boolean = True

        Dim tmp() As String = txt.Text.Split(","c)

        If tmp.Count > 1 Then
            isValid = tmp(1).Length <= 2
        End If

        If Not isValid Then
            Dim caretPosition As Integer = txt.SelectionStart
            txt.Text = m_OldValue
            m_OldValue = txt.Text
            txt.SelectionStart = CInt(IIf(caretPosition = 0, 0, caretPosition - 1))
            Exit Sub
        End If

        m_OldValue = txt.Text

    End Sub

    ''' <summary>
    ''' Any exception thrown by ParseCurrency counts as invalid; the parsed value itself is
    ''' discarded.
    ''' </summary>
    Private Function CheckMoney(ByVal value As String) As Boolean
        Try
            OBVEVO.Common.CS.StringUtil.ParseCurrency(value)
        Catch
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Проверяет состояние объекта. Все ли необходимые поля заполнены? 
    ''' </summary>
    ''' <returns>true - если все корректно</returns>
    ''' <remarks></remarks>
    Public Function ValidateModifDate() As Boolean

        ' The comparison with the start date runs only after the required check and the format
        ' check pass, so ParseDate receives valid text. The box is then flagged when the
        ' composition date is earlier than the procedure start date.
        Dim context As New OBVEVO.Common.Validation.ValidationContext(tipValidation)

        context.ValidateRequired(mtbDateModif)

        context.ValidateDate(mtbDateModif, False)

        If context.Validated Then

            Dim dateOperation As Date = OBVEVO.Common.Util.ParseDate(mtbDateModif.Text, OBVEVO.Common.Util.DateFormat.ShortMonthName)
            context.ValidateIf(mtbDateModif, (dateOperation < OBVEVO.Common.Util.ParseDate(Me.txtDateBegin.Text, OBVEVO.Common.Util.DateFormat.ShortMonthName)), _
                               "Дата cоставления бюджета не может быть меньше даты введения процедуры")
        End If

        Return context.Validated

    End Function

    ''' <summary>
    ''' A control reports Visible as False until the form is shown, so the text the constructor sets
    ''' does not trigger a save. Once the form is shown, each valid date is saved at once.
    ''' </summary>
    Private Sub mtbDateModif_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles mtbDateModif.TextChanged
        If Me.mtbDateModif.Visible Then
            If Me.ValidateModifDate() Then
                Me.Save()
            End If
        End If
        ' State is Nothing while the form is still being constructed, before State is assigned.
        If Not Me.State Is Nothing Then
            Me.State.RaiseCurrentItemChanged()
        End If
    End Sub

    ''' <summary>
    ''' Only non-total income and expense rows get detail rows, built from the "I" or "E" settings.
    ''' An empty detail grid is hidden, and the plus/minus button is removed from every parent row.
    ''' </summary>
    Public Sub OnInitializingDetailGrid(ByVal sender As Object, ByVal e As Xceed.Grid.InitializingDetailGridEventArgs)

        Dim aExpense As BudgetItemDS.BudgetItemRow = Me._budgetItems.BudgetItem(e.Grid.ParentDataRow.Index)

        If Not aExpense._is_total Then

            Select Case aExpense._expense

                Case BudgetItemExpense.Income

                    Me.AppendParentGrid(aExpense, "I", e.Grid)

                Case BudgetItemExpense.Outcome

                    Me.AppendParentGrid(aExpense, "E", e.Grid)

            End Select

        End If

        If e.Grid.DataRows.Count = 0 Then
            e.Grid.Visible = False
        End If
        e.Grid.ParentDataRow.ShowPlusMinus = Xceed.Grid.ShowPlusMinus.No
    End Sub

    ''' <summary>
    ''' Добавляет (в детали) записи по настройкам
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub AppendParentGrid(ByVal Item As BudgetItemDS.BudgetItemRow, ByVal Settings As String, ByVal detailGrid As Xceed.Grid.DetailGrid)

        ' Adds one detail row for each settings category. The fact and planned amounts come from
        ' the controller, negatives are made positive, and the remaining amount is left blank. The
        ' cells are locked, and EndEdit commits each row.
        For Each settingsRow As BudgetSettingsDS.BudgetSettingsRow In BudgetSettingsBO.GetSettings( _
              Item.itemtype_id, Item.budget_id, Settings, False).BudgetSettings

            Dim newRow As Xceed.Grid.DataRow = detailGrid.DataRows.AddNew()

            newRow.Cells.Item("_name").Value = settingsRow.category_name

            Dim realExpense As Decimal = CDec(newRow.Cells.Item("real_expense").Value)

            Dim totalExpense As Decimal = CDec(newRow.Cells.Item("total_expense").Value)

            Select Case Item._expense

                Case BudgetItemExpense.Income
                    realExpense = Me.m_Controller.CalcExpenseTotal(BudgetItemExpense.Income, settingsRow.category_id)
                    ' Multiplying by -1 when the value is negative gives its absolute value, so
                    ' -1500 becomes 1500.
                    realExpense = CInt(IIf(realExpense < 0, -1, 1)) * realExpense
                    totalExpense = Me.m_Controller.CalcExpenseByCategory(settingsRow.category_name, BudgetItemExpense.Income, settingsRow.category_id)
                    totalExpense = CInt(IIf(totalExpense < 0, -1, 1)) * totalExpense

                Case BudgetItemExpense.Outcome
                    ' For expenses, the planned amount adds the claims total for the category name
                    ' before the sign is removed, so -300 + 100 = -200 is shown as 200.
                    totalExpense = Me.m_Controller.CalcExpenseByCategory(settingsRow.category_name, BudgetItemExpense.Outcome, settingsRow.category_id) + Me.m_Controller.CalcClaimsTotal(settingsRow.category_name)
                    totalExpense = CInt(IIf(totalExpense < 0, -1, 1)) * totalExpense
                    realExpense = Me.m_Controller.CalcExpenseTotal(BudgetItemExpense.Outcome, settingsRow.category_id)
                    realExpense = CInt(IIf(realExpense < 0, -1, 1)) * realExpense

            End Select

            newRow.Cells.Item("real_expense").Value = realExpense
            newRow.Cells.Item("total_expense").Value = totalExpense
            ' RefreshGrid treats this blank remaining amount as zero.
            newRow.Cells.Item("projected_expense").Value = String.Empty

            Me.CustomizeBudgetSettingsRow(newRow)

            newRow.EndEdit()
        Next
    End Sub

    ''' <summary>
    ''' On detail rows the description and planned amount are always read-only, whatever the
    ''' budget's access. The _name column is also left sortable here.
    ''' </summary>
    Private Sub CustomizeBudgetSettingsRow(ByVal row As Xceed.Grid.DataRow)
        For Each Cell As Cell In CType(row, CellRow).Cells

            Cell.ParentColumn.CanBeSorted = False

            Select Case Cell.FieldName
                Case "description"
                    Cell.ReadOnly = True
                Case "total_expense"
                    Cell.ReadOnly = True
                Case "_expense", "_name", "_is_total"
                    Cell.ParentColumn.CanBeSorted = True
            End Select

        Next

    End Sub

    ''' <summary>
    ''' Nothing happens when validation fails. Otherwise the parent's total is refreshed first, then
    ''' the row's remaining amount, then the controller recalculates the sums. After that the
    ''' current BudgetItem row is marked modified and everything is saved.
    ''' </summary>
    Public Sub OnCellEditLeft(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim aEditCell As Xceed.Grid.DataCell = CType(sender, Xceed.Grid.DataCell)

        If Me.ValidateCell(aEditCell) Then

            aEditCell.Value = IIf(CType(aEditCell.Value, Decimal) = 0, 0, aEditCell.Value)

            Me.FillCell(aEditCell)
            Me.RecalculateReal(aEditCell)

            Me.Controller.DoCommand("ReCalcSumm")
            Dim tmp As BudgetItemDS.BudgetItemRow = Me._budgetItems.BudgetItem(Me.State.CurrentRow.Index)
            tmp.AcceptChanges()
            tmp.SetModified()

            Me.Save()

        End If

    End Sub

    ''' <summary>
    ''' The remaining amount is the planned amount minus the fact amount, floored at zero. Planned
    ''' 1000 with fact 400 gives 600, and planned 1000 with fact 1200 gives 0.
    ''' </summary>
    Private Sub RecalculateReal(ByVal editCell As Xceed.Grid.DataCell)

        Dim projectedCell As Xceed.Grid.Cell = editCell.ParentRow.Cells.Cast(Of Xceed.Grid.Cell)().FirstOrDefault(Function(c As Xceed.Grid.Cell) c.FieldName = "projected_expense")

        Dim realCell As Xceed.Grid.Cell = editCell.ParentRow.Cells.Cast(Of Xceed.Grid.Cell)().FirstOrDefault(Function(c As Xceed.Grid.Cell) c.FieldName = "real_expense")

        projectedCell.Value = CDec(editCell.Value) - CDec(realCell.Value)

        projectedCell.Value = CDec(IIf(CType(projectedCell.Value, Decimal) <= 0, 0, CType(projectedCell.Value, Decimal)))

    End Sub

    ''' <summary>
    ''' When the edited row sits in a detail grid, the parent row's planned amount becomes the sum
    ''' of the detail rows' planned amounts, so 200 and 300 give 500. Rows with no parent data row
    ''' are left unchanged.
    ''' </summary>
    Private Sub FillCell(ByVal editCell As Xceed.Grid.DataCell)

        Dim detailGrid As Xceed.Grid.DetailGrid = CType(editCell.ParentRow, Xceed.Grid.Row).ParentGrid

        If Not IsNothing(detailGrid.ParentDataRow) Then
            Dim aCell As Xceed.Grid.Cell = CType(detailGrid.ParentDataRow, Xceed.Grid.CellRow).Cells.Cast(Of Xceed.Grid.Cell)().First(Function(c As Cell) c.FieldName = "total_expense")

            aCell.Value = detailGrid.DataRows.Cast(Of Xceed.Grid.DataRow)().Sum(Function(r As Xceed.Grid.DataRow) CDec(r.Cells.Cast(Of Cell)().First(Function(c As Cell) c.FieldName = "total_expense").Value))
        End If

    End Sub

    ''' <summary>
    ''' Does nothing when there is no current row or the form is hidden. Otherwise it scans the
    ''' top-level rows for a matching hidden budgetitem_id, then selects, focuses and scrolls to the
    ''' first match.
    ''' </summary>
    Public Sub SelectBudgetItem(ByVal budgetItemId As Guid)

        If (Me.State.CurrentRow Is Nothing OrElse Not Me.Visible) Then
            Exit Sub
        End If

        For Each row As Xceed.Grid.DataRow In Me.BudgetGrid.Grid.DataRows

            Dim tmp As Guid = CType(CType(row, CellRow).Cells("budgetitem_id").Value, Guid)

            If tmp = budgetItemId Then

                Me.BudgetGrid.Grid.SelectedRows.Clear()
                Me.BudgetGrid.Grid.SelectedRows.Add(row)
                Me.BudgetGrid.Grid.CurrentRow = row
                row.BringIntoView()

                Exit Sub
            End If
        Next
    End Sub

#End Region

#Region " Методы сохранения "

    ''' <summary>
    ''' Общее сохранение данных
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Save()

        ' The items are written before the budget row. The composition date is stored only when
        ' the box holds a valid date and is cleared to NULL otherwise. The modification time is
        ' stamped on every save.
        Me.FirstRun = False
        BudgetItemBO.Update(Me._budgetItems)

        Dim budgetRow As BudgetDS.BudgetRow = Me.m_BudgetDS.Budget.Item(0)

        If OBVEVO.Common.Validation.ValidationContext.DateIsValid(Me.mtbDateModif, False) Then
            SetDbValue(budgetRow, "date_composition", Me.mtbDateModif.Text, DBTypeEnum.Date)
        Else
            budgetRow.Setdate_compositionNull()
        End If

        budgetRow.date_modification = Date.Now

        BudgetBO.Update(Me.m_BudgetDS)
    End Sub


#End Region

    ''' <summary>
    ''' Copies the grid's current row, or Nothing, into State so the handlers that save can find
    ''' their row.
    ''' </summary>
    Private Sub Gridview1_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If Me.BudgetGrid.Grid.CurrentRow Is Nothing Then
            Me.State.CurrentRow = Nothing
        Else
            Me.State.CurrentRow = CType(Me.BudgetGrid.Grid.CurrentRow, Xceed.Grid.DataRow)
        End If
    End Sub

    ''' <summary>
    ''' Saves, rebuilds the item dataset, runs the recalculation, and restores the title kept in
    ''' _baseTitle. The grid is refreshed last so it shows the rebuilt data.
    ''' </summary>
    Public Sub RefreshBudgetItems()
        Me.FirstRun = False
        Me.Save()
        BudgetItemBO.PrepareBudgetItemDS(Me._budgetItems)
        Me.Controller.DoCommand("ReCalcSumm")
        Me.Text = Me._baseTitle
        Me.Controller.DoCommand("Refresh")
    End Sub


    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click

        Me.Close()

    End Sub

    Private Sub cbFullGrid_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbFullGrid.CheckedChanged
        Me.Controller.DoCommand("Refresh")
    End Sub

    ''' <summary>
    ''' The flag is stored on BudgetItemBO before the current rows are shown or hidden right away.
    ''' </summary>
    Public Sub OnHideZeroChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbHideZeroValues.CheckedChanged
        BudgetItemBO.IsHideZeroRows = Me.cbHideZeroValues.Checked

        Me.RefreshGrid(Me.BudgetGrid.Grid.DataRows, Me.cbHideZeroValues.Checked)
    End Sub

    ''' <summary>
    ''' A non-total row with no description and zero planned, fact and remaining amounts is hidden
    ''' or shown as the flag asks. Any other row with detail grids passes the flag down to its first
    ''' detail grid. A zero row is never descended into.
    ''' </summary>
    Private Sub RefreshGrid(ByVal Rows As Xceed.Grid.Collections.DataRowList, ByVal HideZeroRows As Boolean)
        For Each row As Xceed.Grid.DataRow In Rows

            Dim RealExpense As Double = CType(CType(row, CellRow).Cells("real_expense").Value, Double)

            Dim TotalExpense As Double = CType(CType(row, CellRow).Cells("total_expense").Value, Double)

            ' Остаток до плана
            Dim ProjectedExpense As Double = 0

            ' The blank remaining amount written by AppendParentGrid counts as 0 here.
            If Not String.IsNullOrEmpty(CType(CType(row, CellRow).Cells("projected_expense").Value, Object).ToString) Then
                ProjectedExpense = CType(CType(row, CellRow).Cells("projected_expense").Value, Double)
            End If

            ' строка с итоговой информацией
            Dim IsTotalRow As Boolean = CType(CType(row, CellRow).Cells("_is_total").Value, Boolean)

            ' описание
            Dim Description As String = String.Empty

            ' A DBNull description is treated as empty, so it still counts as a row with no
            ' content.
            If Not IsDBNull(CType(CType(row, CellRow).Cells("description").Value, Object)) Then
                Description = CType(CType(row, CellRow).Cells("description").Value, String)
            End If

            If Not IsTotalRow AndAlso String.IsNullOrEmpty(Description) AndAlso ProjectedExpense = 0 AndAlso RealExpense = 0 AndAlso TotalExpense = 0 Then
                CType(row, Row).Visible = Not HideZeroRows

            ElseIf (row.DetailGrids.Count > 0) Then
                Me.RefreshGrid(row.DetailGrids(0).DataRows, HideZeroRows)
            End If
        Next
    End Sub

    ''' <summary>
    ''' The controls move by the change in the label's width. If the label grew from 200 to 240,
    ''' delta is -40 and each control shifts 40 pixels to the right.
    ''' </summary>
    Private Sub SetLocationProcedureInfo(ByVal oldWidth As Integer)
        Dim delta As Integer = oldWidth - Me.lblProcFullName.Size.Width
        Me.txtDateBegin.Location = New Drawing.Point(txtDateBegin.Location.X - delta, txtDateBegin.Location.Y)
        Me.Label4.Location = New Drawing.Point(Label4.Location.X - delta, Label4.Location.Y)
        Me.Label2.Location = New Drawing.Point(Label2.Location.X - delta, Label2.Location.Y)
        Me.txtDateEnd.Location = New Drawing.Point(txtDateEnd.Location.X - delta, txtDateEnd.Location.Y)
        Me.lblDateModif.Location = New Drawing.Point(lblDateModif.Location.X - delta, lblDateModif.Location.Y)
        Me.DatePicker2.Location = New Drawing.Point(DatePicker2.Location.X - delta, DatePicker2.Location.Y)
        Me.mtbDateModif.Location = New Drawing.Point(mtbDateModif.Location.X - delta, mtbDateModif.Location.Y)
    End Sub
End Class
End Namespace
