' Shows and edits the budget of one manager procedure in a grouped grid, with a detail grid of
' category rows under each budget item. The constructor loads the procedure, loads or creates its
' budget record, keeps the budget's planned date in step with the procedure, fills the header
' labels and wires the grid events. The Load handler then asks the controller to refresh. Cell
' handlers validate each amount edit, recompute parent totals and remaining amounts, have the
' controller recalculate, and save through SaveBudget. State carries the current grid row and the
' procedure cache. Handlers look up BudgetItems by grid row index, so the top-level grid rows must
' stay in the same order as BudgetItems.
Imports OBVEVO.Analytics
Imports OBVEVO.Common
Imports OBVEVO.Common.CS
Imports OBVEVO.Common.CS.DataMap
Imports OBVEVO.Common.CS.UI.Helpers
Imports OBVEVO.Common.CS.USettings
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.UIBase

Namespace CreditorClaims
''' <summary>
''' Implements IView so that a BudgetController can drive it. Only the constructor that takes a
''' procedure id sets up State, the controller and the budget data; the parameterless one leaves all
''' three unset.
''' </summary>
Public Class BudgetForm
    Implements IView

    ''' <summary>
    ''' Holds the current grid row and the procedure cache. Cell handlers and access checks
    ''' dereference it, so it must be assigned before SetUpGrid attaches the grid events.
    ''' </summary>
    Public State As BudgetItemState = Nothing
    Public ManagerProcedureId As Guid
    Public BudgetGridSettings As GridSettings
    ''' <summary>
    ''' Is filled outside this form. Handlers index it with DataRow.Index or State.CurrentRow.Index,
    ''' so row N of BudgetItem must be the Nth top-level grid row.
    ''' </summary>
    Public BudgetItems As BudgetItemDS
    ''' <summary>
    ''' The Controller setter casts into this field, so assigning any IController that is not a
    ''' BudgetController throws InvalidCastException.
    ''' </summary>
    Private mController As BudgetController = Nothing
    Private mBudgetId As Guid = Guid.Empty

    ''' <summary>
    ''' таблица "Бюджеты"
    ''' </summary>
    ''' <remarks></remarks>
    Private mBudgetData As BudgetDS

    ''' <summary>
    ''' Holds the designer caption plus the debtor name. ReloadBudget puts it back into Me.Text.
    ''' </summary>
    Public WindowTitle As String

    ''' <summary>
    ''' флаг обновления (с целью сохранения позиции на гриде)
    ''' </summary>
    ''' <remarks></remarks>
    Private mRefresh As Boolean = False
    ''' <summary>
    ''' Holds the last accepted text of an amount cell. OnCellClick sets it, and OnEditorTextChanged
    ''' restores it when an input goes past two decimal places.
    ''' </summary>
    Private mLastCellText As String

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' At this point Me.Text is still the designer caption, because the constructor with a
        ' procedure id appends the debtor name later.
        GoogleAnalytics.Instance().SendScreen(Me.Text)
    End Sub

    Public Property Controller() As IController Implements IView.Controller
        Get
            Return mController
        End Get
        Set(ByVal Value As IController)
            mController = CType(Value, BudgetController)
        End Set
    End Property

    ''' <summary>
    ''' State is exposed through IView only by this private explicit implementation. The setter
    ''' casts, so it requires a BudgetItemState.
    ''' </summary>
    Private Property IView_State() As IState Implements IView.State
        Get
            Return State
        End Get
        Set(ByVal Value As IState)
            State = CType(Value, BudgetItemState)
        End Set
    End Property

    ''' <summary>
    ''' Does not keep its own field; it reads and writes the DummyData flag on BudgetItemBO.
    ''' SaveBudget and ReloadBudget both set it to False.
    ''' </summary>
    Public Property FirstRun() As Boolean
        Get
            Return BudgetItemBO.DummyData
        End Get
        Set(ByVal value As Boolean)
            BudgetItemBO.DummyData = value
        End Set
    End Property

    Public ReadOnly Property Grid() As BaseXceedListControl
        Get
            Return BudgetGrid
        End Get
    End Property

    Public Property BudgetID() As Guid
        Get
            Return mBudgetId
        End Get
        Set(ByVal Value As Guid)
            mBudgetId = Value
        End Set
    End Property

    ''' <summary>
    ''' флаг обновления (с целью сохранения позиции на гриде)
    ''' </summary>
    ''' <remarks></remarks>
    Public Property m_Refresh() As Boolean
        Get
            Return mRefresh
        End Get
        Set(ByVal Value As Boolean)
            mRefresh = Value
        End Set
    End Property

    ''' <summary>
    ''' Sets up the whole form. The procedure and budget must exist, or be creatable, because row 0
    ''' of both datasets is read without a count check.
    ''' </summary>
    Public Sub New(ByVal manprocid As Guid)
        Me.New()
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Dim mandataset As ManagerProcedureDS = ManagerProcedureBO.GetByManProcId(manprocid)
        ManagerProcedureId = manprocid

        mBudgetData = BudgetBO.GetByManProcId(ManagerProcedureId)
        ' A procedure with no budget gets one created and then re-read by its new id. From here on
        ' mBudgetData.Budget(0) always exists.
        If mBudgetData.Budget.Count = 0 Then
            mBudgetId = BudgetBO.CreateByManProcID(ManagerProcedureId)
            mBudgetData = BudgetBO.GetById(mBudgetId)
        Else
            mBudgetId = mBudgetData.Budget(0).budget_id
        End If
        ' Runs on the budget data before State and the controller are created.
        BudgetItemBO.PrepareSystemType(mBudgetData)
        State = New BudgetItemState(Me)
        mController = New BudgetController(Me)
        ' The cache is set only after the controller is built. The ReadOnlyBudget checks in this
        ' constructor and in SetCellsBehaviour read it.
        State.ManagerProcedureCache = mandataset
        PRSetUpForms()
        Dim procedureRow As ManagerProcedureDS.ManagerProcedureRow = mandataset.ManagerProcedure(0)
        ' Captures the label width before the text changes so that SysMoveControl can shift the
        ' neighbouring controls by the difference.
        Dim lblProcFullNameWidth As Integer = Me.lblProcFullName.Size.Width
        Me.lblProcFullName.Text = procedureRow.p_name.ToUpper()
        ' When the procedure has a parent, the label shows the parent procedure's name instead of
        ' its own.
        If (Not procedureRow.Isp_parent_idNull) Then
            Dim parent_mp As ProcedureDS = ProcedureBO.GetById(procedureRow.p_parent_id, Nothing)
            Me.lblProcFullName.Text = parent_mp.Procedure(0).name.ToUpper()
        End If
        SysMoveControl(lblProcFullNameWidth)
        WindowTitle = Me.Text + " — " + DeptorBO.GetDeptorName(procedureRow.deptor_id, Nothing, Nothing)
        Me.Text = WindowTitle
        ' Prefers the resolution start date when one is stored, and falls back to procedure_start.
        If mandataset.ManagerProcedure(0).Isproc_start_resoluteNull Then
            Me.txtDateBegin.Text = mandataset.ManagerProcedure(0).procedure_start.ToShortDateString
        Else
            Me.txtDateBegin.Text = mandataset.ManagerProcedure(0).proc_start_resolute.ToShortDateString
        End If
        Dim DataForBudget As Date
        DataForBudget = ManagerProcedureBO.GetDataForBudget(mandataset)

        ' для правильной работы Бюджетов:
        ' обновляем плановую дату бюджета,
        ' тк бюджеты ориентируются именно на эту дату
        Me.txtDateEnd.Text = DataForBudget.ToShortDateString

        ' Writes to the database only when the stored planned date differs, so an unchanged budget
        ' is not updated each time the form opens.
        If mBudgetData.Budget(0).date_planned <> DataForBudget Then
            mBudgetData.Budget(0).date_planned = DataForBudget
            BudgetBO.Update(mBudgetData)
        End If

        If Not mBudgetData.Budget(0).Isdate_compositionNull() Then
            ' The form is not yet visible here, so OnDateModifTextChanged does not save in
            ' response to this assignment.
            Me.mtbDateModif.Text = mBudgetData.Budget(0).date_composition.ToShortDateString
        End If
        ' Without write access to budgets, the composition date becomes read-only.
        ' SetCellsBehaviour makes the amount and note cells read-only by the same check.
        If AccessInspector.Instance.ReadOnlyBudget(State.ManagerProcedureCache.ManagerProcedure(0)) Then
            ' нет права на запись бюджетов - запрет изменения даты составления
            Me.mtbDateModif.ReadOnly = True
        End If

        SetUpGrid()
    End Sub

#Region "Работа с настройками таблицы"

    ''' <summary>
    ''' Loads the saved column layout under the key GridBudget. The default columns are built only
    ''' when the saved settings have no columns, so changes to this default list do not reach users
    ''' whose saved layout already has columns.
    ''' </summary>
    Private Sub SetUpGridSettings()
        BudgetGridSettings = UserSettings.Instance.GetGridSettings("GridBudget", "", "")
        If BudgetGridSettings Is Nothing Then
            BudgetGridSettings = New GridSettings("GridBudget", "", "", True)
        End If
        If BudgetGridSettings.Columns.Count = 0 Then
            ' Добавляем колонки
            GridHelper.MakeColumn(BudgetGridSettings, "_name", "Статья", 120, True, True, Xceed.Grid.HorizontalAlignment.Center)
            GridHelper.MakeColumn(BudgetGridSettings, "_expense", "Статьи бюджета", 0, True, False)
            GridHelper.MakeMoneyColumn(BudgetGridSettings, "total_expense", "Запланировано", 50, True)
            GridHelper.MakeMoneyColumn(BudgetGridSettings, "real_expense", "Учтено по факту", 50, True)
            GridHelper.MakeMoneyColumn(BudgetGridSettings, "projected_expense", "Осталось до плана", 50, True)
            GridHelper.MakeColumn(BudgetGridSettings, "description", "Примечание", 90, False, True, Xceed.Grid.HorizontalAlignment.Center)
            GridHelper.MakeColumn(BudgetGridSettings, "budgetitem_id", "Индекс статьи", 0, True, False)
            GridHelper.MakeColumn(BudgetGridSettings, "_is_total", "Индикатор итого", 0, True, False)

            ' Groups by _expense. Each group's title starts as its _expense value, and
            ' OnGroupAdded replaces it.
            GridHelper.AddGroupGridInfo(BudgetGridSettings, "_expense")

            BudgetGridSettings.GetColumnSettings("total_expense").Aligment = Xceed.Grid.HorizontalAlignment.Center
            BudgetGridSettings.GetColumnSettings("real_expense").Aligment = Xceed.Grid.HorizontalAlignment.Center
            BudgetGridSettings.GetColumnSettings("projected_expense").Aligment = Xceed.Grid.HorizontalAlignment.Center

            ' Sorting _is_total ascending puts False before True, so total rows sink below the
            ' ordinary items within each group.
            BudgetGridSettings.GetColumnSettings("_is_total").SortDirection = Xceed.Grid.SortDirection.Ascending
            BudgetGridSettings.GetColumnSettings("_is_total").SortIndex = 0
            BudgetGridSettings.GetColumnSettings("_expense").SortDirection = Xceed.Grid.SortDirection.Ascending
        End If

        BudgetGrid.Grid.AllowCellNavigation = True

        ' Keeps State.CurrentRow in step with the grid. OnDescriptionChanged and OnAmountEdited
        ' use its index to find the BudgetItems row to mark and save.
        AddHandler BudgetGrid.Grid.CurrentRowChanged, AddressOf OnCurrentRowChanged

    End Sub
#End Region


    ''' <summary>
    ''' Restores the window size saved by FormBudgetProps_Closed. It is called from the constructor
    ''' and again on Load.
    ''' </summary>
    Private Sub PRSetUpForms()
        Width = Settings.Instance.ABudgetWindowWidth
        Height = Settings.Instance.ABudgetWindowHeight
    End Sub

    Private Sub FormBudgetProps_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        PRSetUpForms()
        ' The controller refresh runs before the toolbars are built from the controller's
        ' EditActions and ViewActions lists and their enabled state is set.
        Controller.DoCommand("Refresh")
        ToolBarHelper.SetUpToolBar(Me.toolBarBudget, mController.EditActions, Me, New IconList().GetType())
        ToolBarHelper.SetUpToolBar(Me.rightToolBarBudget, mController.ViewActions, Me, New IconList().GetType())
        ToolBarHelper.ChangeEnabledAndChecket(Me.toolBarBudget, Me)

        ' When the date picker lies beyond the form's right edge, the composition-date label moves
        ' 30 pixels down and the panel grows by the height of the date box.
        If Me.DatePicker2.Left > Me.Width Then
            Dim value As Integer = 30
            Me.lblDateModif.Left = Me.lblDateModif.Left
            Me.lblDateModif.Top = Me.lblDateModif.Top + value

            Me.Panel3.Height += Me.mtbDateModif.Height

        End If

    End Sub

    Private Sub FormBudgetProps_Closed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Closed
        Settings.Instance.ABudgetWindowHeight = Me.Height
        Settings.Instance.ABudgetWindowWidth = Me.Width
    End Sub

    Private Sub SetUpGrid()

        ' Both handlers are attached before SetUpGridSettings, which applies the settings that
        ' create the groups and rows.
        AddHandler BudgetGrid.Grid.AddingDataRow, AddressOf OnAddingDataRow
        AddHandler BudgetGrid.Grid.GroupAdded, AddressOf OnGroupAdded

        SetUpGridSettings()
        If BudgetGrid.Grid.FixedHeaderRows.Count > 0 Then BudgetGrid.Grid.FixedHeaderRows(0).Height = 34

    End Sub

    ''' <summary>
    ''' Makes group headers bold, keeps them from collapsing and renames them. The Income and
    ''' Outcome values get their descriptions, 4 gets an empty title, and any other value keeps its
    ''' title.
    ''' </summary>
    Private Sub OnGroupAdded(ByVal eventSender As System.Object, ByVal eventArgs As Xceed.Grid.GroupAddedEventArgs)
        Dim groupRow As CustomGroupManagerRow = CType(eventArgs.Group.HeaderRows(0), CustomGroupManagerRow)
        groupRow.IsEnableGroupsCollapsed = False
        groupRow.Font = New System.Drawing.Font("Segoe UI", 12.75!, System.Drawing.FontStyle.Bold)
        Select Case eventArgs.Group.Title
            Case DBCommon.BudgetItemExpense.Income
                eventArgs.Group.Title = CodeAndDescriptionAttribute.GetDescription(DBCommon.BudgetItemExpense.Income)
            Case DBCommon.BudgetItemExpense.Outcome
                eventArgs.Group.Title = CodeAndDescriptionAttribute.GetDescription(DBCommon.BudgetItemExpense.Outcome)
            Case 4
                eventArgs.Group.Title = String.Empty
            Case Else
        End Select
        ' Double-clicking a header sets Collapsed back to False, so a group cannot stay collapsed.
        AddHandler groupRow.DoubleClick, AddressOf OnGroupRowDoubleClick

    End Sub

    Private Sub OnGroupRowDoubleClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Dim GroupRow As CustomGroupManagerRow = CType(eventSender, CustomGroupManagerRow)
        GroupRow.ParentGroup.Collapsed = False
    End Sub

    ''' <summary>
    ''' Runs once for each top-level data row. The row is bolded when the BudgetItems row at the
    ''' same index is a total.
    ''' </summary>
    Private Sub OnAddingDataRow(ByVal eventSender As System.Object, ByVal eventArgs As Xceed.Grid.AddingDataRowEventArgs)
        ' Всем колонкам запрещаем сортировку, кроме тех что указаны
        SetCellsBehaviour(eventArgs.DataRow)

        If BudgetItems.BudgetItem(eventArgs.DataRow.Index)._is_total Then
            eventArgs.DataRow.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Bold)
        End If
    End Sub

    ''' <summary>
    ''' выставляет признак сортировка Да-Нет
    ''' </summary>
    ''' <param name="row"></param>
    ''' <remarks></remarks>
    Private Sub SetCellsBehaviour(ByVal row As Xceed.Grid.DataRow)
        ' Runs for every row, but each cell's ParentColumn is the shared column, so every row
        ' leaves the same result: sorting is off for all columns except _expense and _is_total.
        Dim cell As Xceed.Grid.Cell
        For Each cell In CType(row, Xceed.Grid.CellRow).Cells
            cell.ParentColumn.CanBeSorted = False
            Select Case cell.FieldName
                Case "description"
                    ' A note can be edited only with write access. Each change is saved at once
                    ' through OnDescriptionChanged.
                    cell.ReadOnly = AccessInspector.Instance.ReadOnlyBudget(State.ManagerProcedureCache.ManagerProcedure(0))
                    AddHandler cell.ValueChanged, AddressOf OnDescriptionChanged
                    'для редактирования примечаний в подчиненной таблице
                    AddHandler cell.Click, AddressOf OnCellClick
                Case "total_expense"
                    cell.ReadOnly = AccessInspector.Instance.ReadOnlyBudget(State.ManagerProcedureCache.ManagerProcedure(0))
                    ' Текст запрашиваемой суммы в таблице бюджетов выровнен по правому краю

                    Dim txt As Xceed.Grid.Editors.GridTextBox = CType(cell.CellEditor, Xceed.Grid.Editors.GridTextBox)
                    txt.TextAlign = System.Windows.Forms.HorizontalAlignment.Right

                    ' На итоговых строках сумма не редактируется
                    If CBool(cell.ParentRow.Cells.Cast(Of Xceed.Grid.Cell)().First(Function(c) c.FieldName = "_is_total").Value) Then
                        cell.ReadOnly = True
                    End If

                    ' Sets the amount edit cycle. A click enters edit mode, editor text changes
                    ' are colour-checked and limited to two decimals, and leaving the edit
                    ' validates, recalculates and saves.
                    AddHandler cell.Click, AddressOf OnCellClick
                    AddHandler cell.EditLeft, AddressOf OnAmountEdited
                    AddHandler cell.CellEditor.Control.TextChanged, AddressOf OnEditorTextValidate
                    AddHandler txt.TextChanged, AddressOf OnEditorTextChanged

                Case "_expense", "_is_total"
                    cell.ParentColumn.CanBeSorted = True
                Case Else
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Calls AcceptChanges before SetModified because SetModified requires an Unchanged row.
    ''' Together they force the row into the Modified state so that BudgetItemBO.Update writes it.
    ''' </summary>
    Private Sub OnDescriptionChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        If Not m_Refresh Then
            Dim mBudgetItemRow As BudgetItemDS.BudgetItemRow = BudgetItems.BudgetItem(State.CurrentRow.Index)
            mBudgetItemRow.AcceptChanges()
            mBudgetItemRow.SetModified()
            SaveBudget()
        End If
    End Sub

    ''' <summary>
    ''' A cell passes when its text parses as currency or when it is read-only. A non-total cell
    ''' must also be zero or more. For example, "-5" parses but fails the range check, and "abc"
    ''' fails the parse. The result goes to Tag, and only failing non-total cells get the bad-value
    ''' colour.
    ''' </summary>
    Public Function ValidateCellValue(ByVal cellar As Xceed.Grid.DataCell) As Boolean
        Dim validated As Boolean = SysValidation(cellar.Value.ToString) Or cellar.ReadOnly
        If validated Then
            Dim flag1 As Boolean = validated
            If flag1 Then
                Dim isTotal As Boolean = CBool(cellar.ParentRow.Cells.Cast(Of Xceed.Grid.DataCell)().First(Function(c) c.FieldName = "_is_total").Value)
                If Not isTotal Then
                    validated = 0 <= CDec(cellar.Value)
                End If
            End If
        End If
        cellar.Tag = validated
        If Not validated AndAlso Not CBool(cellar.ParentRow.Cells.Cast(Of Xceed.Grid.DataCell)().First(Function(c) c.FieldName = "_is_total").Value) Then
            cellar.BackColor = ValidationContext.GetBadValueColor
        Else
            cellar.BackColor = System.Drawing.SystemColors.Window
        End If
        Return validated
    End Function

    ''' <summary>
    ''' Gives live colour feedback while the user types. It changes nothing in the data.
    ''' </summary>
    Private Sub OnEditorTextValidate(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim textCe As Xceed.Grid.Editors.GridTextBox = sender
        Dim strResult As String = textCe.Text.ToString
        Dim validated As Boolean = SysValidation(strResult)
        If Not validated Then
            textCe.BackColor = ValidationContext.GetBadValueColor
        Else
            textCe.BackColor = System.Drawing.SystemColors.Window
        End If
    End Sub

    ''' <summary>
    ''' Stores the current text as the fallback for OnEditorTextChanged, then opens the editor only
    ''' if the cell is editable and not already being edited.
    ''' </summary>
    Private Sub OnCellClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim dataCell As Xceed.Grid.Cell = sender

        If Not dataCell.ReadOnly AndAlso Not dataCell.IsBeingEdited Then
            mLastCellText = dataCell.Value.ToString
            If TypeOf dataCell.Value Is Decimal AndAlso CDec(dataCell.Value) = 0 Then
                dataCell.Value = IIf(CDec(dataCell.Value) = 0, 0, dataCell.Value)
            End If
            dataCell.EnterEdit()
        End If
    End Sub

    ''' <summary>
    ''' Treats only a comma as the decimal separator. For example, "12,345" splits into "12" and
    ''' "345"; since "345" has three characters, the text goes back to the previous value, such as
    ''' "12,34", and the caret moves back one place, from 6 to 5. A caret at 0 stays at 0.
    ''' </summary>
    Private Sub OnEditorTextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim textCe As Xceed.Grid.Editors.GridTextBox = sender
        Dim checkMode As Boolean = True
        Dim values As String() = textCe.Text.Split(CChar(","))
        If values.Count > 1 Then
            checkMode = values(1).Length <= 2
        End If

        If Not checkMode Then
            Dim pos As Integer = textCe.SelectionStart
            textCe.Text = mLastCellText
            mLastCellText = textCe.Text
            Dim x As Integer = CInt(IIf(pos = 0, 0, pos - 1))
            textCe.SelectionStart = x
        Else
            mLastCellText = textCe.Text
        End If
    End Sub

    ''' <summary>
    ''' Returns True exactly when StringUtil.ParseCurrency does not throw. The parsed value is
    ''' discarded.
    ''' </summary>
    Private Function SysValidation(ByVal value As String) As Boolean
        Try
            StringUtil.ParseCurrency(value)
        Catch
            Return False
        End Try
        Return True
    End Function

#Region "Проверка значений  в мемоу"


    ''' <summary>
    ''' Requires a non-empty, well-formed date in day-month-year order, then rejects dates before
    ''' the start date shown in txtDateBegin. The condition passed to ValidateIf is the failing case
    ''' that carries the message.
    ''' </summary>
    Public Function ValidateBudgetDate() As Boolean
        Dim validation As New OBVEVO.Common.Validation.ValidationContext(Me.tipValidation)
        validation.ValidateRequired(Me.mtbDateModif)
        validation.ValidateDate(Me.mtbDateModif, False)


        If validation.Validated Then
            Dim enteredDate As Date = OBVEVO.Common.Util.ParseDate(Me.mtbDateModif.Text, OBVEVO.Common.Util.DateFormat.DMY)
            validation.ValidateIf(Me.mtbDateModif, enteredDate < OBVEVO.Common.Util.ParseDate(Me.txtDateBegin.Text, OBVEVO.Common.Util.DateFormat.DMY), _
                                                                "Дата cоставления бюджета не может быть меньше даты " + _
                                                                "введения процедуры")
        End If

        Return validation.Validated
    End Function


    ''' <summary>
    ''' Saves on every valid change, but only while the field is visible. It notifies State even
    ''' when the date is invalid. The Nothing check covers any change that fires before the
    ''' constructor assigns State.
    ''' </summary>
    Private Sub OnDateModifTextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mtbDateModif.TextChanged
        If Me.mtbDateModif.Visible AndAlso ValidateBudgetDate() Then SaveBudget()
        If State IsNot Nothing Then State.NotifyCurrentItemChanged()

    End Sub
#End Region

    ''' <summary>
    ''' Fills the detail grid of a non-total item with category rows, using "I" for income and "E"
    ''' for outcome. An empty detail grid is hidden, and the plus/minus button is always removed.
    ''' </summary>
    Public Sub OnInitializingDetailGrid(ByVal eventSender As System.Object, ByVal eventArgs As Xceed.Grid.InitializingDetailGridEventArgs)

        Dim mRow As BudgetItemDS.BudgetItemRow = BudgetItems.BudgetItem(eventArgs.Grid.ParentDataRow.Index)
        ' если это не итого
        If Not mRow._is_total Then
            Select Case mRow._expense
                Case DBCommon.BudgetItemExpense.Income
                    FillDetailGrid(mRow, "I", eventArgs.Grid)
                Case DBCommon.BudgetItemExpense.Outcome
                    FillDetailGrid(mRow, "E", eventArgs.Grid)
            End Select
        End If
        If eventArgs.Grid.DataRows.Count = 0 Then eventArgs.Grid.Visible = False
        eventArgs.Grid.ParentDataRow.ShowPlusMinus = Xceed.Grid.ShowPlusMinus.Never
    End Sub

    Private Sub FillDetailGrid(ByVal budgetItemRow As BudgetItemDS.BudgetItemRow, ByVal expens As String, ByVal grid As Xceed.Grid.DetailGrid)
        ' Adds one row for each budget-settings category of the item's type and budget.
        For Each budgetsettings As BudgetSettingsDS.BudgetSettingsRow In BudgetSettingsBO.GetSettings(budgetItemRow.itemtype_id, budgetItemRow.budget_id, expens, False).BudgetSettings
            Dim mRowNew As Xceed.Grid.DataRow = grid.DataRows.AddNew()
            mRowNew.Cells("_name").Value = budgetsettings.category_name
            ' These defaults read from the new row are overwritten in both Case branches. They
            ' stay only if _expense is neither Income nor Outcome.
            Dim sumContract As Decimal = CDec(mRowNew.Cells("real_expense").Value)
            Dim sumPlan As Decimal = CDec(mRowNew.Cells("total_expense").Value)
            Select Case budgetItemRow._expense
                Case DBCommon.BudgetItemExpense.Income
                    sumContract = mController.CalcExpenseTotal(DBCommon.BudgetItemExpense.Income, budgetsettings.category_id)
                    ' Multiplying by the sign yields the absolute value, so -150 becomes 150 and
                    ' 150 stays 150.
                    sumContract = CInt(IIf(sumContract < 0, -1, 1)) * sumContract
                    sumPlan = mController.CalcExpenseByCategory(budgetsettings.category_name, DBCommon.BudgetItemExpense.Income, budgetsettings.category_id)
                    sumPlan = CInt(IIf(sumPlan < 0, -1, 1)) * sumPlan
                Case DBCommon.BudgetItemExpense.Outcome
                    ' For outcome, the planned amount is the category's expense plus the claims
                    ' total for that category name, taken as an absolute value after the two are
                    ' added.
                    sumPlan = mController.CalcExpenseByCategory(budgetsettings.category_name, DBCommon.BudgetItemExpense.Outcome, budgetsettings.category_id) + _
                                                                          mController.CalcClaimsTotal(budgetsettings.category_name)
                    sumPlan = CInt(IIf(sumPlan < 0, -1, 1)) * sumPlan
                    sumContract = mController.CalcExpenseTotal(DBCommon.BudgetItemExpense.Outcome, budgetsettings.category_id)
                    sumContract = CInt(IIf(sumContract < 0, -1, 1)) * sumContract
            End Select
            mRowNew.Cells("real_expense").Value = sumContract
            mRowNew.Cells("total_expense").Value = sumPlan

            ' Left empty rather than 0; Hide_Zero_Rows treats an empty value as zero.
            mRowNew.Cells("projected_expense").Value = String.Empty

            ' Всем колонкам запрещаем сортировку, кроме тех что указаны
            genName(mRowNew)

            ' Commits the new row to the detail grid after its cells are filled and locked.
            mRowNew.EndEdit()
        Next
    End Sub

    ''' <summary>
    ''' Makes the note and planned amount read-only on detail rows and allows sorting on _expense,
    ''' _name and _is_total only.
    ''' </summary>
    Private Sub genName(ByVal rowLoc As Xceed.Grid.DataRow)
        Dim cell As Xceed.Grid.Cell
        For Each cell In CType(rowLoc, Xceed.Grid.CellRow).Cells
            cell.ParentColumn.CanBeSorted = False
            Select Case cell.FieldName
                Case "description"
                    cell.ReadOnly = True
                Case "total_expense"
                    cell.ReadOnly = True
                Case "_expense", "_name", "_is_total"
                    cell.ParentColumn.CanBeSorted = True
                Case Else
            End Select
        Next
    End Sub

    ''' <summary>
    ''' The steps run in order: normalise, roll up the detail total, recompute the remaining amount,
    ''' let the controller recalculate, then mark and save. The row marked is the top-level current
    ''' row, not the edited detail row.
    ''' </summary>
    Public Sub OnAmountEdited(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Dim targetCell As Xceed.Grid.DataCell = eventSender
        If ValidateCellValue(targetCell) Then

            targetCell.Value = IIf(CDec(targetCell.Value) = 0, 0, targetCell.Value)

            UpdateParentTotal(targetCell)
            UpdateProjectedExpense(targetCell)
            Controller.DoCommand("ReCalcSumm")

            Dim BudgetItemRow As BudgetItemDS.BudgetItemRow = BudgetItems.BudgetItem(State.CurrentRow.Index)
            BudgetItemRow.AcceptChanges()
            BudgetItemRow.SetModified()
            SaveBudget()

        End If
    End Sub

    ''' <summary>
    ''' Remaining equals planned minus actual, clamped at zero. For example, 1000 planned and 300
    ''' actual gives 700, while 1000 and 1200 gives -200, shown as 0.
    ''' </summary>
    Private Sub UpdateProjectedExpense(ByVal targetCell As Xceed.Grid.DataCell)
        Dim projectedExpense As Xceed.Grid.Cell = targetCell.ParentRow.Cells.Cast(Of Xceed.Grid.Cell)().FirstOrDefault(Function(c) c.FieldName = "projected_expense")
        Dim realExpense As Xceed.Grid.Cell = targetCell.ParentRow.Cells.Cast(Of Xceed.Grid.Cell)().FirstOrDefault(Function(c) c.FieldName = "real_expense")
        projectedExpense.Value = CDec(targetCell.Value) - CDec(realExpense.Value)
        projectedExpense.Value = CDec(IIf(CDec(projectedExpense.Value) <= 0, 0, CDec(projectedExpense.Value)))
    End Sub

    ''' <summary>
    ''' Acts only for cells inside a detail grid. It sets the parent row's total_expense to the sum
    ''' of the detail rows' total_expense; for example, 300 + 200 gives 500. A top-level grid has no
    ''' ParentDataRow, so nothing changes there.
    ''' </summary>
    Private Sub UpdateParentTotal(ByVal cBudget_Item As Xceed.Grid.DataCell)

        Dim detailGrid As Xceed.Grid.DetailGrid = cBudget_Item.ParentRow.ParentGrid
        ' пересчитываем сумму родительской строки
        If Not IsNothing(detailGrid.ParentDataRow) Then
            Dim cellsCollection As Xceed.Grid.CellRow = detailGrid.ParentDataRow

            Dim ItogCell As Xceed.Grid.Cell = cellsCollection.Cells.Cast(Of Xceed.Grid.Cell)().First(Function(c) c.FieldName = "total_expense")
            Dim dataRowsCollection As Xceed.Grid.DataRowCollection = detailGrid.DataRows

            ItogCell.Value = dataRowsCollection.Cast(Of Xceed.Grid.DataRow)().Sum(Function(r) CDec(CType(r, Xceed.Grid.CellRow).Cells.Cast(Of Xceed.Grid.Cell)().First(Function(c) c.FieldName = "total_expense").Value))

        End If
    End Sub


#Region "Связь  грида статей с подчиненным"
    ''' <summary>
    ''' Acts only when a current row exists and the form is shown. It selects just the first
    ''' top-level row whose budgetitem_id matches, makes it current and scrolls to it. With no
    ''' match, the selection is left as it was.
    ''' </summary>
    Public Sub SelectRowByBudgetItem(ByVal BudgetItemId As Guid)
        If State.CurrentRow IsNot Nothing Then
            If Visible Then
                For Each dataRow As Xceed.Grid.DataRow In BudgetGrid.Grid.DataRows
                    If CType(CType(dataRow, Xceed.Grid.CellRow).Cells("budgetitem_id").Value, Guid) = BudgetItemId Then
                        CType(BudgetGrid.Grid.SelectedRows, Xceed.Grid.Collections.RowList).Clear()
                        CType(BudgetGrid.Grid.SelectedRows, Xceed.Grid.Collections.RowList).Add(CType(dataRow, Xceed.Grid.Row))
                        BudgetGrid.Grid.CurrentRow = dataRow
                        dataRow.BringIntoView()
                        Return
                    End If
                Next
            End If
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Writes the items first, then the budget row. The composition date is stored when the text is
    ''' a valid date and cleared to null otherwise, and the modification time is stamped every time.
    ''' </summary>
    Private Sub SaveBudget()
        FirstRun = False
        BudgetItemBO.Update(BudgetItems)

        Dim mbudget As BudgetDS.BudgetRow = mBudgetData.Budget(0)
        If OBVEVO.Common.Validation.ValidationContext.DateIsValid(Me.mtbDateModif, False) Then
            DBCommon.SetDbValue(mbudget, "date_composition", Me.mtbDateModif.Text, DBCommon.DBTypeEnum.Date)
        Else
            mbudget.Setdate_compositionNull()
        End If
        mbudget.date_modification = Date.Now
        BudgetBO.Update(mBudgetData)
    End Sub

    ''' <summary>
    ''' An empty grid gives a Nothing current row. Handlers that use State.CurrentRow.Index need a
    ''' current row.
    ''' </summary>
    Private Sub OnCurrentRowChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        If BudgetGrid.Grid.CurrentRow Is Nothing Then
            State.CurrentRow = Nothing
        Else
            State.CurrentRow = CType(BudgetGrid.Grid.CurrentRow, Xceed.Grid.DataRow)
        End If
    End Sub

#Region "Кнопки сохранить, отменить"
    ''' <summary>
    ''' Saves first so that pending edits are not lost, then rebuilds the item data, recalculates,
    ''' restores the caption and refreshes the grid.
    ''' </summary>
    Public Sub ReloadBudget()
        FirstRun = False
        SaveBudget()
        BudgetItemBO.PrepareBudgetItemDS(BudgetItems)
        Controller.DoCommand("ReCalcSumm")

        Me.Text = WindowTitle
        Controller.DoCommand("Refresh")
    End Sub

    Private Sub btnCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub
#End Region


    ''' <summary>
    ''' Only triggers a controller refresh; this form does not read the checkbox value itself.
    ''' </summary>
    Private Sub cbFullGrid_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cbFullGrid.CheckedChanged
        Controller.DoCommand("Refresh")
    End Sub


    Public Sub OnHideZeroChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cbHideZeroValues.CheckedChanged
        ' Stores the flag on BudgetItemBO before hiding, so that later refreshes can read the same
        ' setting.
        BudgetItemBO.IsHideZeroRows = Me.cbHideZeroValues.Checked
        Hide_Zero_Rows(Me.BudgetGrid.Grid.DataRows, Me.cbHideZeroValues.Checked)
    End Sub

    ''' <summary>
    ''' A row counts as empty when it is not a total, has no note, and its actual, planned and
    ''' remaining amounts are all zero. Such rows are hidden or shown. Other rows recurse into their
    ''' first detail grid, so detail rows under an empty row are not visited.
    ''' </summary>
    Private Sub Hide_Zero_Rows(ByVal Rows As Xceed.Grid.Collections.DataRowList, ByVal HideZero As Boolean)

        For Each row As Xceed.Grid.DataRow In Rows
            Dim value_real_expense As Double = CDbl(row.Cells("real_expense").Value)
            Dim value_total_expense As Double = CDbl(row.Cells("total_expense").Value)
            Dim value_projected_expense As Double = 0

            If Not String.IsNullOrEmpty(row.Cells("projected_expense").Value.ToString) Then
                value_projected_expense = CDbl(row.Cells("projected_expense").Value)
            End If
            Dim is_total As Boolean = CBool(row.Cells("_is_total").Value)
            Dim is_description As String = String.Empty
            If Not IsDBNull(row.Cells("description").Value) Then is_description = CStr(row.Cells("description").Value)

            If Not is_total AndAlso String.IsNullOrEmpty(is_description) AndAlso value_projected_expense = 0 AndAlso value_real_expense = 0 AndAlso value_total_expense = 0 Then

                row.Visible = Not HideZero
            Else
                ' строки с суммами, итоговые строки и строки с примечанием не прячем
                If row.DetailGrids.Count > 0 Then
                    Hide_Zero_Rows(row.DetailGrids(0).DataRows, HideZero)
                End If
            End If
        Next

    End Sub

#Region "Подстройка положения компонентов при изменении длины наименования процедуры"


    ''' <summary>
    ''' K is the old width minus the new width of the procedure label. For example, 200 to 260 gives
    ''' K = -60, so the date labels and boxes move 60 pixels to the right.
    ''' </summary>
    Private Sub SysMoveControl(ByVal oldWidth As Integer)
        Dim K As Integer = (oldWidth - Me.lblProcFullName.Size.Width)
        Me.txtDateBegin.Location = New System.Drawing.Point(Me.txtDateBegin.Location.X - K, Me.txtDateBegin.Location.Y)
        Me.Label4.Location = New System.Drawing.Point(Me.Label4.Location.X - K, Me.Label4.Location.Y)
        Me.Label2.Location = New System.Drawing.Point(Me.Label2.Location.X - K, Me.Label2.Location.Y)
        Me.txtDateEnd.Location = New System.Drawing.Point(Me.txtDateEnd.Location.X - K, Me.txtDateEnd.Location.Y)

        Me.lblDateModif.Location = New System.Drawing.Point(Me.lblDateModif.Location.X - K, Me.lblDateModif.Location.Y)
        Me.DatePicker2.Location = New System.Drawing.Point(Me.DatePicker2.Location.X - K, Me.DatePicker2.Location.Y)
        Me.mtbDateModif.Location = New System.Drawing.Point(Me.mtbDateModif.Location.X - K, Me.mtbDateModif.Location.Y)
    End Sub
#End Region

End Class
End Namespace
