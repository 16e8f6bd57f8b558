' Holds the state behind a budget form: the grid row selected and the amounts shown on each budget
' item. Setting CurrentRow raises a toolbar state-change event. RecalculateBudgetItems walks the
' BudgetItemDataTable bound to that row's grid and fills each income or outcome row's total, real
' and projected amounts from transaction, outsource, creditor-claim and debtor-debt figures.
' ApplySummaryTotals then writes income, outcome and deficit sums into the rows flagged _is_total.
' Both steps need ManagerProcedureCache holding a row and CurrentRow set, since the calculations
' read ManagerProcedure(0) and dates parsed from the form's text boxes.
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Data.DBCommon
Imports OBVEVO.UIBase

Namespace CreditorClaims

#Region " BudgetItemState "

    Public Class BudgetItemState
        Inherits BaseState

#Region " Constructors "

        Public Sub New(ByVal View As IView)

            MyBase.New(View)


        End Sub

#End Region

#Region " Properties "

        ''' <summary>
        ''' CType throws InvalidCastException if the view passed to the constructor is not a
        ''' BudgetForm.
        ''' </summary>
        Public ReadOnly Property ParentControl() As BudgetForm

            Get
                Return CType(View, BudgetForm)
            End Get

        End Property

        ''' <summary>
        ''' Every calculation below reads only ManagerProcedure(0), so this must be assigned and
        ''' hold at least one row before any recalculation.
        ''' </summary>
        Private _managerProcedureCache As ManagerProcedureDS = Nothing

        Public Property ManagerProcedureCache() As ManagerProcedureDS

            Get
                Return _managerProcedureCache
            End Get
            Set(ByVal Value As ManagerProcedureDS)
                _managerProcedureCache = Value
            End Set
        End Property

        Private _currentItem As Xceed.Grid.DataRow

        Public Property CurrentRow() As Xceed.Grid.DataRow
            Get
                Return _currentItem
            End Get
            Set(ByVal Value As Xceed.Grid.DataRow)
                ' The event below is raised on every assignment, including Nothing or the same
                ' row, so toolbar listeners must cope with both.
                _currentItem = Value
                NotifyCurrentItemChanged()
            End Set
        End Property

        Public Sub NotifyCurrentItemChanged()
            RaiseStateChangedEvent("CurrentItemChanged_ToolBar", ParentControl.toolBarBudget)
        End Sub

        ''' <summary>
        ''' Indexes the bound table by the grid row's Index, so it relies on grid order matching
        ''' table order; it throws when CurrentRow is Nothing.
        ''' </summary>
        Public ReadOnly Property CurrentBudgetItem() As BudgetItemDS.BudgetItemRow
            Get
                Return CType(CurrentRow.GridControl.DataSource, BudgetItemDS.BudgetItemDataTable)(CurrentRow.Index)
            End Get
        End Property

        Default Public ReadOnly Property IsTypeItem(ByVal expense As BudgetItemExpense) As Boolean
            Get
                ' AndAlso short-circuits, so CurrentBudgetItem is never evaluated without a
                ' selected row; an item with an empty itemtype_id is not counted as typed.
                If Not CurrentRow Is Nothing AndAlso CurrentBudgetItem._expense = expense AndAlso _
                                                        CurrentBudgetItem.itemtype_id <> Guid.Empty Then
                    Return True
                End If
                Return False
            End Get
        End Property

        Public ReadOnly Property IsCustomItem() As Boolean
            Get
                ' A null _custom column, or no selected row, yields False rather than an
                ' exception.
                If Not CurrentRow Is Nothing AndAlso Not CurrentBudgetItem.Is_customNull Then
                    Return CurrentBudgetItem._custom
                End If
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Returns one category id per settings row, in the order returned; with no settings the
        ''' bound is -1 and the array is empty.
        ''' </summary>
        Private Function GetCategoryIdsByBudgetItemId(ByVal itemTypeId As Guid) As Guid()
            Dim dataSource As BudgetSettingsDS = BudgetSettingsBO.GetByBudgetItemId(itemTypeId)
            Dim _result(dataSource.BudgetSettings.Count - 1) As Guid
            Dim n As Int32 = 0
            For Each row As BudgetSettingsDS.BudgetSettingsRow In dataSource.BudgetSettings
                _result.SetValue(row.category_id, n)
                n += 1
            Next
            Return _result
        End Function

        ''' <summary>
        ''' Same query as the id lookup, returning category names in the same order.
        ''' </summary>
        Private Function GetCategoryNamesByBudgetItemId(ByVal itemTypeId As Guid) As String()
            Dim dataSource As BudgetSettingsDS = BudgetSettingsBO.GetByBudgetItemId(itemTypeId)
            Dim _result(dataSource.BudgetSettings.Count - 1) As String
            Dim n As Int32 = 0
            For Each row As BudgetSettingsDS.BudgetSettingsRow In dataSource.BudgetSettings
                _result.SetValue(row.category_name, n)
                n += 1
            Next
            Return _result
        End Function

        ''' <summary>
        ''' Rows whose _expense is neither Income nor Outcome, such as deficit rows, fall through
        ''' the Select unchanged. Each amount is made non-negative by multiplying by -1 when below
        ''' zero.
        ''' </summary>
        Public Sub RecalculateBudgetItems()
            Dim budgetItems As BudgetItemDS.BudgetItemDataTable = CType(CurrentRow.GridControl.DataSource, BudgetItemDS.BudgetItemDataTable)
            Dim itemsEnumerator As IEnumerator = budgetItems.Rows.GetEnumerator

            While itemsEnumerator.MoveNext
                Dim item As BudgetItemDS.BudgetItemRow = CType(itemsEnumerator.Current, BudgetItemDS.BudgetItemRow)
                If Not item Is Nothing Then
                    Select Case item._expense
#Region " BudgetItemExpense.Income "
                        ' Income: real is transactions by category at mtbDateModif, total is the
                        ' investor-payment balance, and projected is what remains. E.g. total 100,
                        ' real 30 gives projected 70; real 130 gives 0.
                        Case BudgetItemExpense.Income
                            item.real_expense = CalcTotalByCategory(item.itemtype_id, BudgetItemExpense.Income)
                            ' Flips a negative sum to positive, e.g. -250 becomes 250.
                            item.real_expense = item.real_expense * CInt(IIf(item.real_expense < 0, -1, 1))

                            item.total_expense = CalcTotalClaimForPaymentAtCurrentDate(item.itemtype_id)
                            item.total_expense = item.total_expense * CInt(IIf(item.total_expense < 0, -1, 1))

                            item.projected_expense = SubtractNotBelowZero(item.total_expense, item.real_expense)
                            item.projected_expense = item.projected_expense * CInt(IIf(item.projected_expense < 0, -1, 1))
#End Region
#Region " BudgetItemExpense.Outcome "
                        ' Outcome: total is outsource volume plus debtor debt for the item's
                        ' categories; real is outgoing transactions at mtbDateModif.
                        Case BudgetItemExpense.Outcome
                            item.total_expense = CalcTotalOutsourceAndOptimizeAtCurrentDate(item.itemtype_id) + CalcTotalDebitorDebtAtCurrentDate(item.itemtype_id)
                            item.total_expense = item.total_expense * CInt(IIf(item.total_expense < 0, -1, 1))

                            item.real_expense = CalcTotalByCategory(item.itemtype_id, BudgetItemExpense.Outcome)
                            item.real_expense = item.real_expense * CInt(IIf(item.real_expense < 0, -1, 1))

                            item.projected_expense = SubtractNotBelowZero(item.total_expense, item.real_expense)
                            item.projected_expense = item.projected_expense * CInt(IIf(item.projected_expense < 0, -1, 1))
#End Region
                    End Select
                End If
            End While
        End Sub

        ''' <summary>
        ''' CalcSumm returns a Hashtable keyed by amount and direction; each Select takes element
        ''' (0), so a missing total row for a direction throws IndexOutOfRangeException.
        ''' </summary>
        Public Sub ApplySummaryTotals()

            Dim hashItem As Hashtable = BudgetItemBO.CalcSumm(ParentControl.BudgetItems)

            Dim incomeTotalSumm As BudgetItemDS.BudgetItemRow = CType(ParentControl.BudgetItems.BudgetItem.Select("_expense=" & BudgetItemExpense.Income & "AND _is_total=" & True), BudgetItemDS.BudgetItemRow())(0)
            incomeTotalSumm.total_expense = CType(hashItem("total_expense_income"), Decimal)
            incomeTotalSumm.real_expense = CType(hashItem("real_expense_income"), Decimal)
            incomeTotalSumm.projected_expense = CType(hashItem("projected_expense_income"), Decimal)

            Dim outcomeTotalSumm As BudgetItemDS.BudgetItemRow = CType(ParentControl.BudgetItems.BudgetItem.Select("_expense=" & BudgetItemExpense.Outcome & _
                                                               "AND _is_total=" & True), BudgetItemDS.BudgetItemRow())(0)
            outcomeTotalSumm.total_expense = CType(hashItem("total_expense_outcome"), Decimal)
            outcomeTotalSumm.real_expense = CType(hashItem("real_expense_outcome"), Decimal)
            outcomeTotalSumm.projected_expense = CType(hashItem("projected_expense_outcome"), Decimal)

            Dim totalSumm As BudgetItemDS.BudgetItemRow = CType(ParentControl.BudgetItems.BudgetItem.Select("_expense=" & BudgetItemExpense.Deficit & _
                                                                "AND _is_total=" & True), BudgetItemDS.BudgetItemRow())(0)

            ' The deficit row is income minus outcome and may go negative, e.g. income 500 and
            ' outcome 700 give -200.
            totalSumm.total_expense = CType(hashItem("total_expense_income"), Decimal) - CType(hashItem("total_expense_outcome"), Decimal)
            totalSumm.real_expense = CType(hashItem("real_expense_income"), Decimal) - CType(hashItem("real_expense_outcome"), Decimal)
            totalSumm.projected_expense = CType(hashItem("projected_expense_income"), Decimal) - CType(hashItem("projected_expense_outcome"), Decimal)
        End Sub

        ''' <summary>
        ''' Chooses the income or outcome calculator for the first manager procedure; any other
        ''' expense value yields zero without querying.
        ''' </summary>
        Private Function CalcTotalByCategory(ByVal itemTypeId As Guid, ByVal expense As BudgetItemExpense) As Decimal
            Select Case expense
#Region " BudgetItemExpense.Income "
                Case BudgetItemExpense.Income
                    Dim iCalc As New AccountTransactionBO.IncomeCalculator(_managerProcedureCache.ManagerProcedure(0).manproc_id)
                    Dim dateCalc As DateTime = Util.ParseDate(ParentControl.mtbDateModif.Text)
                    Return iCalc.CalcTotalAtDate(dateCalc, GetCategoryIdsByBudgetItemId(itemTypeId))
#End Region
#Region " BudgetItemExpense.Outcome "
                Case BudgetItemExpense.Outcome
                    Dim o_calc As New AccountTransactionBO.OutcomeCalculator(_managerProcedureCache.ManagerProcedure(0).manproc_id)
                    Dim dateCalc As DateTime = Util.ParseDate(ParentControl.mtbDateModif.Text)
                    Return o_calc.CalcTotalAtDate(dateCalc, GetCategoryIdsByBudgetItemId(itemTypeId))
#End Region
                Case Else
                    Return New Decimal
            End Select
        End Function


        ''' <summary>
        ''' Unlike the other calculations, this one takes its report date from txtDateEnd, not
        ''' mtbDateModif.
        ''' </summary>
        Private Function CalcTotalOutsourceAndOptimizeAtCurrentDate(ByVal itemTypeId As Guid) As Decimal
            Dim managerProcedureRow As ManagerProcedureDS.ManagerProcedureRow = _managerProcedureCache.ManagerProcedure(0)

            Dim outsourceVolumeCalculator As New OBVEVO.Reports.OutsourceVolumeCalculator(managerProcedureRow)
            Dim reportDate As Date = Util.ParseDate(ParentControl.txtDateEnd.Text)

            Dim sum As Decimal = outsourceVolumeCalculator.CalcTotalAtDate(Date.MaxValue, GetCategoryIdsByBudgetItemId(itemTypeId), reportDate, False)

            Return sum

        End Function

        ''' <summary>
        ''' Names go in as both key and value; the ContainsKey check skips duplicates, which
        ''' Hashtable.Add would otherwise reject.
        ''' </summary>
        Private Function CalcTotalDebitorDebtAtCurrentDate(ByVal itemTypeId As Guid) As Decimal
            Dim cutoffDate As Date = Util.ParseDate(ParentControl.mtbDateModif.Text)
            Dim categoryNames As New Hashtable
            Dim commitments As String() = GetCategoryNamesByBudgetItemId(itemTypeId)
            For i As Integer = 0 To commitments.Count - 1
                If Not categoryNames.ContainsKey(commitments(i)) Then
                    categoryNames.Add(commitments(i), commitments.GetValue(i))
                End If
            Next

            Return CreditorClaimBO.GetAllByManProcId(Me._managerProcedureCache.ManagerProcedure(0).manproc_id, False).CreditorClaim _
                .Cast(Of CreditorRegistryDS.CreditorClaimRow)() _
                .Sum(Function(cc As CreditorRegistryDS.CreditorClaimRow) As Decimal
                         ' A claim counts only when its trimmed commitment matches a category
                         ' name. Queues 11 to 15 are dated by claim_date; all others by date_in.
                         If Not cc.IscommitmentNull() AndAlso categoryNames.ContainsValue(cc.commitment.Trim()) Then
                             ' A queue 11–15 claim with a null or late claim_date adds zero and
                             ' does not fall back to date_in, e.g. a queue 12 claim dated after
                             ' the cutoff contributes nothing.
                             If Not cc.Is_queueNull() AndAlso cc._queue >= 11 AndAlso cc._queue <= 15 Then
                                 If Not cc.Isclaim_dateNull() AndAlso cc.claim_date <= cutoffDate Then
                                     Return cc.claim_sum
                                 End If
                             ElseIf Not cc.Isdate_inNull() AndAlso cc.date_in <= cutoffDate Then
                                 Return cc.claim_sum
                             End If
                         End If
                         Return New Decimal
                     End Function)

        End Function

        Private Function CalcTotalClaimForPaymentAtCurrentDate(ByVal itemTypeId As Guid) As Decimal
            Dim budgetItemTypeDS As BudgetItemTypeDS = BudgetItemTypeBO.GetById(itemTypeId)

            ' Only the item type named for investor payments gets a value; any other type, or an
            ' id not found, returns zero.
            If budgetItemTypeDS.BudgetItemType.Count > 0 AndAlso budgetItemTypeDS.BudgetItemType(0).name = ItemTypeName(BudgetItemType.InvestorPayments) Then
                ' Uses the form's ManagerProcedureId rather than the cached procedure row.
                Dim itemListDataTableCache As ItemListDS.ItemListDataTable = ItemListBO.GetDeptorDebtsList(ParentControl.ManagerProcedureId).ItemList

                Dim sumTotalBalance = Aggregate itemListRow In itemListDataTableCache Into Sum(itemListRow.price_balance)
                Return CDec(sumTotalBalance)
            End If

            Return New Decimal
        End Function

        ''' <summary>
        ''' Floors the difference at zero: (100, 130) gives 0 and (100, 30) gives 70. pstotal is
        ''' passed ByRef but never changed.
        ''' </summary>
        Public Function SubtractNotBelowZero(ByRef pstotal As Decimal, ByVal pscommitment As Decimal) As Decimal
            If (pstotal < pscommitment) Then
                Return New Decimal
            End If
            Return pstotal - pscommitment
        End Function


#End Region


    End Class

#End Region

End Namespace
