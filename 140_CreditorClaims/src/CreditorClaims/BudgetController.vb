' Drives the budget screen by deciding which toolbar, menu and keyboard commands are enabled and
' then running them against the form returned by ParentControl and its State. Each command first
' passes through EnabledCommand. A read-only budget is limited to viewing commands, and editing
' commands depend on the current item's expense kind and custom flag. Reloading the grid rebuilds
' the optional per-account detail grids, and width handlers keep their columns aligned with the
' master grid. Recalculation runs on a BackgroundWorker, with the grid hidden and IsCalc set until
' the completion handler reverses both.
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Data.DBCommon
Imports OBVEVO.Common
Imports OBVEVO.UIBase
Imports OBVEVO.Analytics
Imports OBVEVO.Reports

Namespace CreditorClaims
Public Class BudgetController
    Inherits AMABaseController

    ''' <summary>
    ''' Built once in the constructor; ContextActions is the list shown as the popup menu when the
    ''' RClick command arrives.
    ''' </summary>
    Public EditActions As Action()
    Public ViewActions As Action()
    Public ContextActions As Action()

    ''' <summary>
    ''' Casts the base View to BudgetForm, so this controller expects to be constructed with a
    ''' BudgetForm view; any other view type makes every access throw InvalidCastException.
    ''' </summary>
    Public Shadows ReadOnly Property ParentControl() As BudgetForm
        Get
            Return DirectCast(View, BudgetForm)
        End Get
    End Property

    ''' <summary>
    ''' Shared instances reused by every controller; the first constructor argument of each is the
    ''' command name that EnabledCommand and DoCommand match as a string.
    ''' </summary>
    Public Class CommandActions
        Public Shared CreateItemAction As Action = New ActionToolbar("CreateItem", "Добавить статью", "TAddButton.png") With {.IsAdd = True, .IsVisibleText = True}
        Public Shared DeleteItemAction As Action = New ActionToolbar("DeleteItem", "Удалить", "TDelete.png") With {.IsVisibleText = True}
        Public Shared CalcRealExpenseAction As Action = New ActionToolbar("CalcRealExpense", " Рассчитать", "RealExpense.png") With {.IsVisibleText = True}
        Public Shared PrintBudgetAction As Action = New Action("PrintBudget", "Печать бюджета", "TPrint.png")
        Public Shared SettingsAction As Action = New Action("Settings", "Свойства статьи", "TOpenInfo.png")
    End Class

    ''' <summary>
    ''' True from the moment a recalculation worker is started until its RunWorkerCompleted handler
    ''' runs.
    ''' </summary>
    Private m_IsCalc As Boolean
    Public Property IsCalc() As Boolean
        Get
            Return m_IsCalc
        End Get
        Set(ByVal Value As Boolean)
            m_IsCalc = Value
        End Set
    End Property

    Public Sub New(ByVal controlView As IView)
        MyBase.New(controlView)
        IsCalc = False
        EditActions = New Action() {CommandActions.CreateItemAction, CommandActions.DeleteItemAction, CommandActions.CalcRealExpenseAction}
        ViewActions = New Action() {GridViewBase.ActionDefinitions.GridReportAction, CommandActions.PrintBudgetAction}
        ' DeleteItemAction and CalcRealExpenseAction are the same shared instances that also
        ' appear in EditActions.
        ContextActions = New Action() {CommandActions.DeleteItemAction, ActionCatalog.ActionDefinitions.EmptyAction, CommandActions.CalcRealExpenseAction, CommandActions.SettingsAction}
    End Sub

    ''' <summary>
    ''' For a read-only budget of the first cached managed procedure, only Refresh, GridReport,
    ''' PrintBudget, Resize and ResizeCtrl return True, and the check ends before ValidateBudgetDate
    ''' is reached.
    ''' </summary>
    Public Overrides Function EnabledCommand(ByVal commandName As String) As Boolean
        If AccessInspector.Instance.ReadOnlyBudget(ParentControl.State.ManagerProcedureCache.ManagerProcedure(0)) Then
            Select Case commandName
                Case "Refresh"
                    Return True
                Case "GridReport"
                    Return True
                Case "PrintBudget"
                    Return True
                Case "Resize", "ResizeCtrl"
                    Return True
                Case Else
                    Return False
            End Select
        End If
        ' Runs on every enabled check of a writable budget, including the nested checks made when
        ' DoCommand calls itself, for example Refresh followed by Resize.
        ParentControl.ValidateBudgetDate()
        Select Case commandName
            Case "DClick", "BEnter", "Settings"
                ' Editing needs the state to be on an Income or Outcome item; a superuser may then
                ' open any such item, while other users may open only custom items.
                If (ParentControl.State(BudgetItemExpense.Income) OrElse ParentControl.State(BudgetItemExpense.Outcome)) Then
                    If WorkspaceState.IsSuperuser Then
                        Return True
                    End If
                    Return (ParentControl.State.IsCustomItem)
                Else
                    Return False
                End If
            Case "DeleteItem"
                Return ParentControl.State.IsCustomItem
            Case "CalcRealExpense"
                Return True
            ' Names not listed here, such as RClick, BInsert, BDelete, ReCalcSumm or Resize on a
            ' writable budget, are decided by the base controller.
            Case Else
                Return MyBase.EnabledCommand(commandName)
        End Select
    End Function

    ''' <summary>
    ''' A command that EnabledCommand rejects is ignored without any message. Exceptions are shown
    ''' in an error box rather than rethrown. A nested DoCommand call resets the cursor to Default
    ''' in its own Finally, before the outer command has finished.
    ''' </summary>
    Public Overrides Sub DoCommand(ByVal commandName As String)
        If EnabledCommand(commandName) Then
            ParentControl.Cursor = Cursors.WaitCursor
            Try
                Select Case commandName
                    Case "Resize", "ResizeCtrl"
                        BaseXceedListControl.SetXceedColumnWidth(ParentControl.BudgetGrid.Grid, 4)

                        ' Изменяем ширину колонок для вложенных гридов (аккаунтов)
                        If ParentControl.BudgetGrid.Grid.DetailGridTemplates.Count > 0 Then
                            For Each CurrentRow As Xceed.Grid.DataRow In ParentControl.BudgetGrid.Grid.DataRows
                                ' Widths are copied by index, which relies on the detail grid
                                ' having the master's columns in the same order; FillGridByAccount
                                ' builds them in that order.
                                For index As Integer = 0 To CurrentRow.DetailGrids(0).Columns.Count - 1
                                    CurrentRow.DetailGrids(0).Columns(index).Width = ParentControl.BudgetGrid.Grid.Columns(index).Width
                                Next

                                ' Narrowing the name column by the detail side margin keeps the
                                ' later columns aligned with the master grid. For example, a
                                ' master _name width of 200 with a 24-pixel margin leaves 176.
                                CurrentRow.DetailGrids(0).Columns("_name").Width -= CurrentRow.DetailGrids(0).SideMargin.Width
                            Next
                        End If
                    Case "DClick", "BEnter", "Settings"
                        Dim item_type As String = "I"
                        If DirectCast(ParentControl.State, BudgetItemState).CurrentBudgetItem._expense = BudgetItemExpense.Income Then
                            item_type = "E"
                        End If
                        EditBudgetItemVersions(False, item_type)
                    Case "Refresh"
                        ReloadBudgetGrid()
                    Case "RClick"
                        Dim Popup As New PopupMenuHelper(ContextActions, Me, (New IconList).GetType())
                        Popup.ShowPopupMenu()
                    Case "GridReport"
                        DoGridReport()
                        GoogleAnalytics.Instance().SendAction("Денежные операции", "Бюджет", "Открыть бюджет в Excel")
                    Case "PrintBudget"
                        PrintBudget()
                    Case "CreateItem", "BInsert"
                        Dim item_type As String = "I"
                        If DirectCast(ParentControl.State, BudgetItemState).CurrentBudgetItem._expense = BudgetItemExpense.Income Then
                            item_type = "E"
                        End If
                        EditBudgetItemVersions(True, item_type)
                        GoogleAnalytics.Instance().SendAction("Денежные операции", "Бюджет", "Добавление статьи бюджета")
                    Case "DeleteItem", "BDelete"
                        DeleteItem()
                    Case "CalcRealExpense"
                        ' A new worker and new handler subscriptions are created on each run.
                        ' Hiding the grid and setting IsCalc before RunWorkerAsync guarantees that
                        ' the completion handler finds them to undo.
                        Dim CalcThread As New ComponentModel.BackgroundWorker

                        AddHandler CalcThread.DoWork, AddressOf CalcThread_DoWork
                        AddHandler CalcThread.RunWorkerCompleted, AddressOf CalcThread_RunWorkerCompleted

                        ParentControl.BudgetGrid.Visible = False
                        IsCalc = True

                        CalcThread.RunWorkerAsync()
                        ' Sent right after the worker starts, so it is recorded even if the
                        ' calculation later fails.
                        DirectCast(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.CalculateBudget, Nothing)
                    Case "ReCalcSumm"
                        CalcRealExpense()
                    Case Else
                        MyBase.DoCommand(commandName)
                End Select
            Catch ex As Exception
                Alert.ShowErrorBox(ex)
            Finally
                ParentControl.Cursor = Cursors.Default
            End Try
        End If
    End Sub

    ''' <summary>
    ''' viewDialog is True only on the CreateItem path. There a fresh Guid replaces the item type id
    ''' and non_custom stays False. When editing, non_custom is the inverse of the stored type's
    ''' custom flag. personal_card_id starts as the current procedure and is replaced by the type's
    ''' procedure_id whenever the type row exists.
    ''' </summary>
    Private Sub EditBudgetItemVersions(ByVal viewDialog As Boolean, ByVal item_type As String)
        Dim non_custom As Boolean = False
        Dim personal_card_id As Guid = (DirectCast(AMABaseController.Instance, MainController)).AMAState.ProcedureID
        Dim ds As BudgetItemTypeDS = BudgetItemTypeBO.GetById(ParentControl.State.CurrentBudgetItem.itemtype_id)
        If ds.BudgetItemType.Count > 0 Then
            If Not viewDialog Then
                non_custom = Not ds.BudgetItemType(0).custom
            End If
            personal_card_id = ds.BudgetItemType(0).procedure_id
        End If

        Dim subform As BudgetSettingsForm
        If Not viewDialog Then
            subform = New BudgetSettingsForm(ParentControl.State.CurrentBudgetItem.budgetitem_id, ParentControl.State.CurrentBudgetItem.itemtype_id, non_custom, personal_card_id, _
                                             viewDialog, ParentControl.State.CurrentBudgetItem.budget_id, item_type)
        Else
            subform = New BudgetSettingsForm(ParentControl.State.CurrentBudgetItem.budgetitem_id, Guid.NewGuid(), non_custom, personal_card_id, _
                                             viewDialog, ParentControl.State.CurrentBudgetItem.budget_id, item_type)
        End If

        ' Only an OK result reloads the grid; the dialog is disposed after it closes in either
        ' case.
        If subform.ShowDialog = Windows.Forms.DialogResult.OK Then
            DoCommand("Refresh")
        End If
        subform.Dispose()
    End Sub

    Private Sub DeleteItem()
        ' Reached through DoCommand, whose EnabledCommand check allows DeleteItem only for custom
        ' items.
        BudgetItemBO.Delete(ParentControl.State.CurrentBudgetItem.budgetitem_id)
        DoCommand("Refresh")
    End Sub

    ''' <summary>
    ''' Called from CalcThread_DoWork, so it runs on the worker thread: item recalculation comes
    ''' first, then summary totals, then the budget reload.
    ''' </summary>
    Private Sub ReCalcSumm()
        DirectCast(ParentControl.State, BudgetItemState).RecalculateBudgetItems()
        CalcRealExpense()
        ParentControl.ReloadBudget()
    End Sub

    Private Sub CalcRealExpense()
        DirectCast(ParentControl.State, BudgetItemState).ApplySummaryTotals()
    End Sub

    Protected Overridable Sub DoGridReport()
        UiCommandHelper.ExportGridReport(ParentControl.BudgetGrid.Grid, False)
    End Sub

    Private Sub PrintBudget()
        ' Delegates to the global controller instance rather than to this controller's own
        ' DoCommand.
        AMABaseController.Instance.DoCommand("PrintBudget")

    End Sub

    Public Sub ReloadBudgetGrid()
        ' m_Refresh stays True for the whole load and is cleared only after EndLoading.
        ParentControl.m_Refresh = True

        ParentControl.BudgetGrid.Visible = False

        ' Removing the templates and the detail handler resets the grid to a flat list;
        ' FillGridByAccount adds both back when the full-grid box is checked, so the handler never
        ' stacks across reloads.
        ParentControl.BudgetGrid.Grid.DetailGridTemplates.Clear()
        RemoveHandler ParentControl.BudgetGrid.Grid.InitializingDetailGrid, AddressOf ParentControl.OnInitializingDetailGrid
        ParentControl.BudgetGrid.StartLoading()

        ParentControl.toolBarBudget.Focus()

        ' Guid.Empty is kept when no row is current and is then passed to SelectRowByBudgetItem.
        Dim CurrentItemId As Guid = Guid.Empty
        If Not ParentControl.State.CurrentRow Is Nothing Then
            CurrentItemId = ParentControl.State.CurrentBudgetItem.budgetitem_id
        End If
        ParentControl.BudgetItems = BudgetItemBO.GetByBudgetId(ParentControl.BudgetID, True)
        ParentControl.BudgetGrid.DataLoad(ParentControl.BudgetGridSettings, ParentControl.Controller, ParentControl.BudgetItems.BudgetItem, False)

        ParentControl.BudgetGrid.RefreshView()
        ' Goes through DoCommand, so the column resize happens only when EnabledCommand allows
        ' Resize.
        DoCommand("Resize")
        ParentControl.SelectRowByBudgetItem(CurrentItemId)

        ParentControl.Text = ParentControl.WindowTitle
        ParentControl.BudgetGrid.Focus()
        ParentControl.BudgetGrid.EndLoading()
        ParentControl.m_Refresh = False

        If ParentControl.cbFullGrid.Checked Then
            FillGridByAccount()
        End If
        ' Invoked directly with no sender or arguments after the detail grids are rebuilt.
        ParentControl.OnHideZeroChanged(Nothing, Nothing)

        ParentControl.BudgetGrid.Visible = True
    End Sub

    Private Sub FillGridByAccount()
        ' Builds one detail template that mirrors the master columns. projected_expense is typed
        ' as String, the three expense columns are centred and all other columns are
        ' right-aligned.
        AddHandler ParentControl.BudgetGrid.Grid.InitializingDetailGrid, AddressOf ParentControl.OnInitializingDetailGrid
        Dim AccountDetailGrid As New Xceed.Grid.DetailGrid
        With AccountDetailGrid
            .SelectionBackColor = ParentControl.BudgetGrid.Grid.SelectionBackColor
            .SelectionForeColor = ParentControl.BudgetGrid.Grid.SelectionForeColor
            .TopMargin.Height = 0
            .BottomMargin.Height = 0
        End With

        ParentControl.BudgetGrid.Grid.SideMargin.Width = 0
        ' Заполняем заголовки колонок
        For Each sourceColumn As Xceed.Grid.Column In ParentControl.BudgetGrid.Grid.Columns
            Dim currentColumnList As Xceed.Grid.Collections.ColumnList = (AccountDetailGrid).Columns
            Dim newColumn As New Xceed.Grid.Column(sourceColumn.FieldName, IIf(sourceColumn.FieldName = "projected_expense", GetType(String), sourceColumn.DataType)) With {.Width = sourceColumn.Width, .ReadOnly = sourceColumn.ReadOnly, .Visible = sourceColumn.Visible, .FormatSpecifier = sourceColumn.FormatSpecifier, _
                                   .HorizontalAlignment = IIf(sourceColumn.FieldName = "total_expense" OrElse sourceColumn.FieldName = "real_expense" OrElse sourceColumn.FieldName = "projected_expense", Xceed.Grid.HorizontalAlignment.Center, Xceed.Grid.HorizontalAlignment.Right)}
            currentColumnList.Add(newColumn)
            ' Removing before adding keeps each master column with a single WidthChanged
            ' subscription no matter how many reloads call this method.
            RemoveHandler sourceColumn.WidthChanged, New EventHandler(AddressOf MyCommands_WidthChanged)
            AddHandler sourceColumn.WidthChanged, New EventHandler(AddressOf MyCommands_WidthChanged)
        Next
        ' The margin grows by 12 and _name shrinks by the whole margin, so the total width of the
        ' detail row matches the master row.
        AccountDetailGrid.SideMargin.Width += 12
        AccountDetailGrid.Columns("_name").Width -= AccountDetailGrid.SideMargin.Width

        ParentControl.BudgetGrid.Grid.DetailGridTemplates.Add(AccountDetailGrid)
        ParentControl.BudgetGrid.Grid.UpdateDetailGrids()
    End Sub

    Private Sub MyCommands_WidthChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' Nothing is synced until detail templates exist and at least one data row is loaded.
        If Not (ParentControl.BudgetGrid.Grid.DetailGridTemplates.Count > 0 AndAlso ParentControl.BudgetGrid.Grid.DataRows.Count > 0) Then
            Return
        End If

        Dim row As Xceed.Grid.DataRow = ParentControl.BudgetGrid.Grid.DataRows(0)
        Dim col As Xceed.Grid.Column = CType(sender, Xceed.Grid.Column)

        ' Only the first data row's detail grid is updated. The lookup expects a detail column
        ' with the same FieldName, which FillGridByAccount ensures by copying every master column.
        Dim col_src As Xceed.Grid.Column = row.DetailGrids(0).Columns.Cast(Of Xceed.Grid.Column).First(Function(r) r.FieldName = col.FieldName)
        col_src.Width = col.Width

        If col_src.FieldName = "_name" Then
            col_src.Width -= row.DetailGrids(0).SideMargin.Width
        End If
    End Sub


    ''' <summary>
    ''' The calculator is chosen by expense type for the first cached managed procedure, at the date
    ''' typed into mtbDateModif. Any other type returns 0.
    ''' </summary>
    Public Function CalcExpenseTotal(ByVal type As BudgetItemExpense, ByVal budget_id As Guid) As Decimal
        Select Case type
            Case BudgetItemExpense.Income
                With New AccountTransactionBO.OutcomeCalculator(ParentControl.State.ManagerProcedureCache.ManagerProcedure(0).manproc_id)
                    Dim Sum As Decimal = .CalcTotalAtDateForCategory(Util.ParseDate(ParentControl.mtbDateModif.Text, Util.DateFormat.ShortDate), budget_id)
                    Return Sum
                End With

            Case BudgetItemExpense.Outcome
                With New AccountTransactionBO.IncomeCalculator(ParentControl.State.ManagerProcedureCache.ManagerProcedure(0).manproc_id)
                    Dim Sum As Decimal = .CalcTotalAtDateForCategory(Util.ParseDate(ParentControl.mtbDateModif.Text, Util.DateFormat.ShortDate), budget_id)
                    Return Sum
                End With

            Case Else
                Return 0
        End Select
    End Function

    ''' <summary>
    ''' Income totals use Date.MaxValue with the end date typed into txtDateEnd. Outcome totals
    ''' count only when groupTitle equals the name of BudgetItemType.Возврат_от_дебитора, and then
    ''' add up the debtors' price_balance. Every other case returns 0.
    ''' </summary>
    Public Function CalcExpenseByCategory(ByVal groupTitle As String, ByVal expense As BudgetItemExpense, ByVal budget_id As Guid) As Decimal
        Select Case expense
            Case BudgetItemExpense.Income
                With New OutsourceVolumeCalculator(ParentControl.State.ManagerProcedureCache.ManagerProcedure(0))
                    Return .CalcTotalAtDateForCategory(Date.MaxValue, budget_id, Util.ParseDate(ParentControl.txtDateEnd.Text, Util.DateFormat.ShortDate), False)
                End With

            Case BudgetItemExpense.Outcome
                If DBCommon.ItemTypeName(BudgetItemType.Возврат_от_дебитора) = groupTitle Then
                    Dim DeptorsTable As ItemListDS.ItemListDataTable = ItemListBO.GetDeptorDebtsList(ParentControl.ManagerProcedureId).ItemList
                    Return DeptorsTable.Sum(Function(row) row.price_balance)
                End If
                Return 0
            Case Else
                Return 0
        End Select
    End Function

    Public Function CalcClaimsTotal(ByVal groupTitle As String) As Decimal
        Dim Date_ As Date = Util.ParseDate(ParentControl.mtbDateModif.Text, Util.DateFormat.ShortDate)
        Dim Creditors As CreditorRegistryDS.CreditorClaimDataTable = _
            CreditorClaimBO.GetAllByManProcId(ParentControl.State.ManagerProcedureCache.ManagerProcedure(0).manproc_id, False).CreditorClaim

        ' Only claims whose commitment equals groupTitle are counted. Queues 11 to 15 are dated by
        ' claim_date, and other or null queues by date_in. For example, a queue-12 claim of 1000
        ' whose claim_date falls before the modification date adds 1000, while a queue-3 claim
        ' with a null date_in adds 0.
        Return Creditors.Cast(Of CreditorRegistryDS.CreditorClaimRow).Sum(Function(row) If(Not row.IscommitmentNull AndAlso row.commitment = groupTitle, _
                                                  If(Not row.Is_queueNull AndAlso (row._queue >= 11 _
                                                  AndAlso row._queue <= 15), _
                                                  If(Not row.Isclaim_dateNull AndAlso row.claim_date <= Date_, row.claim_sum, 0D), _
                                                  If(Not row.Isdate_inNull AndAlso row.date_in <= Date_, row.claim_sum, 0D)), _
                                              0D))
    End Function

    Private Sub CalcThread_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
        ' Any exception thrown here is captured by the worker and delivered as e.Error to the
        ' completion handler.
        ReCalcSumm()
    End Sub

    ''' <summary>
    ''' This handler restores the grid, clears IsCalc and shows any error from the work. It does not read e.Result.
    ''' </summary>
    Private Sub CalcThread_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)
        ParentControl.BudgetGrid.Visible = True
        IsCalc = False
        If e.Error IsNot Nothing Then
            Alert.ShowErrorBox(e.Error)
        End If
    End Sub
End Class
End Namespace
