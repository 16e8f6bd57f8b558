' Keeps the selected budget grid row for a BudgetForm and recomputes the amounts of its budget
' items. RecalculateBudgetItems works from the grid that CurrentRow belongs to. It fills total,
' real and projected amounts for each income and outcome row, using transaction calculators,
' outsourced volumes, creditor claims and debtor balances. ApplySummaryTotals then writes the
' income, outcome and deficit total rows of the form's _budgetItems from BudgetItemBO.CalcSumm.
' These calculations need ManagerProcedureCache to hold at least one ManagerProcedure row, and
' they parse the form's date boxes as month-day-year.
Option Strict On
Imports OBVEVO.Data
Imports OBVEVO.UIBase
Imports OBVEVO.Common
Imports OBVEVO.Reports
Imports OBVEVO.Data.BO
Imports OBVEVO.Data.DBCommon

Namespace ManagerProcedureForms
Public Class BudgetItemState
    Inherits OBVEVO.UIBase.BaseState

#Region "Constructors .ctors()"
    Public Sub New(ByVal ownerView As IView)
        MyBase.New(ownerView)
    End Sub
#End Region


    ''' <summary>
    ''' Casts the owning view with CType, so it throws if the view is not a BudgetForm.
    ''' </summary>
    Public ReadOnly Property ParentControl() As BudgetForm
        Get
            Return CType(View, BudgetForm)
        End Get
    End Property

    ''' <summary>
    ''' Every calculation reads row 0 of its ManagerProcedure table, so it must be assigned before
    ''' RecalculateBudgetItems runs.
    ''' </summary>
    Private _managerProcedureCache As ManagerProcedureDS = Nothing
    Public Property ManagerProcedureCache() As ManagerProcedureDS
        Get
            Return _managerProcedureCache
        End Get
        Set(ByVal value As ManagerProcedureDS)
            _managerProcedureCache = value
        End Set
    End Property

    Private _currentRow As Xceed.Grid.DataRow
    Public Property CurrentRow() As Xceed.Grid.DataRow
        Get
            Return _currentRow
        End Get
        Set(ByVal value As Xceed.Grid.DataRow)
            ' The toolbar event is raised on every assignment, including Nothing and a
            ' reassignment of the same row.
            _currentRow = value
            RaiseCurrentItemChanged()
        End Set
    End Property

    Public Sub RaiseCurrentItemChanged()
        RaiseStateChangedEvent("CurrentItemChanged_ToolBar", ParentControl.toolBarBudget)
    End Sub

    Public ReadOnly Property CurrentBudgetItem() As BudgetItemDS.BudgetItemRow
        Get
            ' Maps the grid row to its data row by using the grid row's Index as a position in the
            ' grid's DataSource table. It throws when CurrentRow is Nothing.
            Return CType(DirectCast(CurrentRow, Xceed.Grid.GridElement).GridControl.DataSource,  _
                BudgetItemDS.BudgetItemDataTable)(CurrentRow.Index)
        End Get
    End Property

    Public ReadOnly Property IsTypeItem(ByVal expense As BudgetItemExpense) As Boolean
        Get
            ' AndAlso short-circuits, so CurrentBudgetItem is never evaluated without a selected
            ' row. An item with an empty itemtype_id counts as not typed.
            If Not CurrentRow Is Nothing AndAlso _
              CurrentBudgetItem._expense = CType(expense, Long) AndAlso _
              CurrentBudgetItem.itemtype_id <> Guid.Empty Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    Public ReadOnly Property IsCustomItem() As Boolean
        Get
            ' A DBNull _custom is treated as False rather than passed to CBool.
            If Not CurrentRow Is Nothing AndAlso Not CurrentBudgetItem.Is_customNull Then
                Return CBool(CurrentBudgetItem._custom)
            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' Queries the budget settings for the item type and returns their category_id values in row
    ''' order. When there are no settings, ReDim to -1 yields an empty array.
    ''' </summary>
    Private Function GetCategoryIds(ByVal itemTypeId As Guid) As Guid()
        Dim manproc_id As Guid()
        Dim _rowBudgetSettings As BudgetSettingsDS = _
            BudgetSettingsBO.GetByBudgetItemId(itemTypeId)
        ReDim manproc_id(_rowBudgetSettings.BudgetSettings.Count - 1)
        Dim _index As Integer = 0
        For Each _rowBudgetSetting As BudgetSettingsDS.BudgetSettingsRow In _
            _rowBudgetSettings.BudgetSettings
            manproc_id.SetValue(_rowBudgetSetting.category_id, _index)
            _index += 1
        Next
        Return manproc_id
    End Function

    ''' <summary>
    ''' Same query as GetCategoryIds but returns category_name. Each call hits BudgetSettingsBO
    ''' again.
    ''' </summary>
    Private Function GetCategoryNames(ByVal itemTypeId As Guid) As String()
        Dim manproc_id As String()
        Dim _rowBudgetSettings As BudgetSettingsDS = _
            BudgetSettingsBO.GetByBudgetItemId(itemTypeId)
        ReDim manproc_id(_rowBudgetSettings.BudgetSettings.Count - 1)
        Dim _index As Integer = 0
        For Each _rowBudgetSetting As BudgetSettingsDS.BudgetSettingsRow In _
            _rowBudgetSettings.BudgetSettings
            manproc_id.SetValue(_rowBudgetSetting.category_name, _index)
            _index += 1
        Next
        Return manproc_id
    End Function

    ''' <summary>
    ''' Rows whose _expense is neither Income nor Outcome, such as the total rows, are left
    ''' untouched.
    ''' </summary>
    Public Sub RecalculateBudgetItems()
        Dim _budgetItem As BudgetItemDS.BudgetItemRow
        For Each _budgetItem In _
            DirectCast(DirectCast(CurrentRow, Xceed.Grid.GridElement).GridControl.DataSource,  _
            BudgetItemDS.BudgetItemDataTable).Rows
            If Not _budgetItem Is Nothing Then
                Select Case _budgetItem._expense
                    Case BudgetItemExpense.Income
                        _budgetItem.real_expense = _
                            CalcTransactionSum(_budgetItem.itemtype_id, BudgetItemExpense.Income)
                        ' Multiplying by -1 when negative turns each amount into its absolute
                        ' value, for example -250 becomes 250.
                        _budgetItem.real_expense *= CDec(IIf(_budgetItem.real_expense < 0, -1, 1))

                        ' For income, the planned total comes only from debtor balances, so it is
                        ' non-zero only for the debtor item type.
                        _budgetItem.total_expense = CalcDeptorSum(_budgetItem.itemtype_id)
                        _budgetItem.total_expense *= CDec(IIf(_budgetItem.total_expense < 0, -1, 1))

                        ' Real is subtracted from total with a floor of zero. For example, total
                        ' 1000 and real 300 give 700, while real 1200 gives 0. The sign flip that
                        ' follows therefore never changes the value.
                        _budgetItem.projected_expense = SubtractNotBelowZero(_budgetItem.total_expense, _budgetItem.real_expense)
                        _budgetItem.projected_expense *= CDec(IIf(_budgetItem.projected_expense < 0, -1, 1))
                    Case BudgetItemExpense.Outcome
                        ' Outcome total combines outsourced volumes up to the end date with
                        ' creditor claims up to the modification date.
                        _budgetItem.total_expense = CalcProjectedOutcomeSum(_budgetItem.itemtype_id) _
                        + CalcDateIscomeSum(_budgetItem.itemtype_id)

                        _budgetItem.total_expense *= CDec(IIf(_budgetItem.total_expense < 0, -1, 1))

                        _budgetItem.real_expense = _
                            CalcTransactionSum(_budgetItem.itemtype_id, BudgetItemExpense.Outcome)
                        _budgetItem.real_expense *= CDec(IIf(_budgetItem.real_expense < 0, -1, 1))

                        _budgetItem.projected_expense = SubtractNotBelowZero(_budgetItem.total_expense, _budgetItem.real_expense)
                        _budgetItem.projected_expense *= CDec(IIf(_budgetItem.projected_expense < 0, -1, 1))
                End Select
            End If
        Next
    End Sub

    ''' <summary>
    ''' CalcSumm's hashtable keys are read for the income and outcome totals. The deficit row is
    ''' derived from those same six values.
    ''' </summary>
    Public Sub ApplySummaryTotals()
        Dim sumValues As Hashtable = BudgetItemBO.CalcSumm(ParentControl._budgetItems)

        ' Takes the first row matching the expense kind and the total flag. Index (0) throws when
        ' no such row exists.
        Dim _rowBudgetItem As  _
            BudgetItemDS.BudgetItemRow = CType(ParentControl._budgetItems.BudgetItem.Select( _
                "_expense=" + CType(BudgetItemExpense.Income, String) + "AND _is_total=" + _
                CType(True, String)), BudgetItemDS.BudgetItemRow())(0)
        _rowBudgetItem.total_expense = CDec(sumValues("total_expense_income"))
        _rowBudgetItem.real_expense = CDec(sumValues("real_expense_income"))
        _rowBudgetItem.projected_expense = CDec(sumValues("projected_expense_income"))

        _rowBudgetItem = CType(ParentControl._budgetItems.BudgetItem.Select( _
                "_expense=" + CType(BudgetItemExpense.Outcome, String) + "AND _is_total=" + _
                CType(True, String)), BudgetItemDS.BudgetItemRow())(0)
        _rowBudgetItem.total_expense = CDec(sumValues("total_expense_outcome"))
        _rowBudgetItem.real_expense = CDec(sumValues("real_expense_outcome"))
        _rowBudgetItem.projected_expense = CDec(sumValues("projected_expense_outcome"))

        _rowBudgetItem = CType(ParentControl._budgetItems.BudgetItem.Select( _
                "_expense=" + CType(BudgetItemExpense.Deficit, String) + "AND _is_total=" + _
                CType(True, String)), BudgetItemDS.BudgetItemRow())(0)
        ' Deficit is income minus outcome and is not made absolute. For example, totals of 5000
        ' income and 7000 outcome give -2000.
        _rowBudgetItem.total_expense = CDec(sumValues("total_expense_income")) - CDec(sumValues("total_expense_outcome"))
        _rowBudgetItem.real_expense = CDec(sumValues("real_expense_income")) - CDec(sumValues("real_expense_outcome"))
        _rowBudgetItem.projected_expense = CDec(sumValues("projected_expense_income")) - _
            CDec(sumValues("projected_expense_outcome"))
    End Sub

    ''' <summary>
    ''' The date comes from mtbDateModif, and only categories linked to the item type are summed.
    ''' Any other expense kind returns 0.
    ''' </summary>
    Private Function CalcTransactionSum(ByVal itemTypeId As Guid, ByVal expense As  _
             BudgetItemExpense) As Decimal
        Select Case expense
            Case BudgetItemExpense.Income
                Dim _calculator As New AccountTransactionBO.IncomeCalculator(_managerProcedureCache.ManagerProcedure(0).manproc_id)
                Dim _modifDate As Date = Util.ParseDate(ParentControl.mtbDateModif.Text, Util.DateFormat.mdy)
                Return _calculator.CalcTotalAtDate(_modifDate, GetCategoryIds(itemTypeId))
            Case BudgetItemExpense.Outcome
                Dim _calculator As New AccountTransactionBO.OutcomeCalculator(_managerProcedureCache.ManagerProcedure(0).manproc_id)
                Dim _modifDate As Date = Util.ParseDate(ParentControl.mtbDateModif.Text, Util.DateFormat.mdy)
                Return _calculator.CalcTotalAtDate(_modifDate, GetCategoryIds(itemTypeId))
            Case Else
                Return 0
        End Select
    End Function

    ''' <summary>
    ''' Passes Date.MaxValue as the at-date and the parsed txtDateEnd text as the end date, along
    ''' with the category ids of the item type.
    ''' </summary>
    Private Function CalcProjectedOutcomeSum(ByVal itemTypeId As Guid) As Decimal
        Dim manproc_id As ManagerProcedureDS.ManagerProcedureRow = _managerProcedureCache.ManagerProcedure(0)
        Dim _calculator As New OutsourceVolumeCalculator(manproc_id)

        Dim _endDate As Date = Util.ParseDate(ParentControl.txtDateEnd.Text, Util.DateFormat.mdy)
        Dim _sum As Decimal = _calculator.CalcTotalAtDate(Date.MaxValue, GetCategoryIds(itemTypeId), _endDate, False)
        Return _sum
    End Function

    ''' <summary>
    ''' Sums claim_sum of the procedure's creditor claims whose trimmed commitment equals one of the
    ''' item type's category names. Claims in queues 11 to 15 are cut off by claim_date, and all
    ''' others by date_in, both inclusive of CutoffDate.
    ''' </summary>
    Private Function CalcDateIscomeSum(ByVal itemTypeId As Guid) As Decimal
        Dim CutoffDate As Date = Util.ParseDate(ParentControl.mtbDateModif.Text, Util.DateFormat.mdy)
        Dim CategoryValues As Hashtable = New Hashtable
        Dim _categoryCodes As String() = GetCategoryNames(itemTypeId)

        ' Category names are added as both key and value, and duplicates are skipped. Only the
        ' values are looked up later.
        For i As Integer = 0 To _categoryCodes.Count - 1
            If Not CategoryValues.ContainsKey(_categoryCodes(i)) Then
                CategoryValues.Add(_categoryCodes(i), _categoryCodes.GetValue(i))
            End If
        Next
        ' A claim with a null commitment, or a null date in its applicable field, contributes 0.
        ' For example, a queue 12 claim of 400 with an earlier claim_date adds 400, while a queue
        ' 3 claim with a null date_in adds nothing.
        Dim _total As Decimal = _
            Aggregate CreditorClaim As CreditorRegistryDS.CreditorClaimRow In _
                CreditorClaimBO.GetAllByManProcId(_managerProcedureCache.ManagerProcedure(0).manproc_id, False, Nothing).CreditorClaim _
            Into Sum(If(Not CreditorClaim.IscommitmentNull() AndAlso _
                        CategoryValues.ContainsValue(CreditorClaim.commitment.Trim()), _
                     If(Not CreditorClaim.Is_queueNull() AndAlso CreditorClaim._queue >= 11 AndAlso CreditorClaim._queue <= 15, _
                        If(Not CreditorClaim.Isclaim_dateNull() AndAlso CreditorClaim.claim_date <= CutoffDate, _
                           CreditorClaim.claim_sum, 0D), _
                        If(Not CreditorClaim.Isdate_inNull() AndAlso CreditorClaim.date_in <= CutoffDate, _
                           CreditorClaim.claim_sum, 0D)), _
                     0D))

        Return _total

    End Function

    ''' <summary>
    ''' Returns the sum of price_balance over the debtor debts list of ParentControl._procedureId,
    ''' but only when the item type's name matches ItemTypeName(BudgetItemType._30_Debitorka). An
    ''' unknown id or any other type yields 0.
    ''' </summary>
    Private Function CalcDeptorSum(ByVal itemTypeId As Guid) As Decimal
        Dim _totalSum As Decimal
        Dim _budgetItemType As BudgetItemTypeDS = BudgetItemTypeBO.GetById(itemTypeId)
        If (_budgetItemType.BudgetItemType.Count > 0) AndAlso _
            _budgetItemType.BudgetItemType(0).name = ItemTypeName(BudgetItemType._30_Debitorka) Then
            Dim _itemLists As ItemListDS.ItemListDataTable = _
                ItemListBO.GetDeptorDebtsList(ParentControl._procedureId).ItemList
            _totalSum = CDec(Aggregate Item In _itemLists _
                Into Sum(Item.price_balance))
        Else
            _totalSum = 0
        End If
        Return _totalSum
    End Function

    ''' <summary>
    ''' Result is never negative. Total is passed ByRef but is not modified here.
    ''' </summary>
    Public Function SubtractNotBelowZero(ByRef total As Decimal, ByVal amount As Decimal) As Decimal
        If total < amount Then
            Return 0
        Else
            Return total - amount
        End If
    End Function
End Class
End Namespace
