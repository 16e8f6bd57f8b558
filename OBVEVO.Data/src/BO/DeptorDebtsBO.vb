Imports OBVEVO.Data.DeptorsDebtDSTableAdapters

Namespace BO

    ''' <summary>
    ''' The debts owed to the debtor (receivables, DeptorsDebt rows) of a procedure: their list,
    ''' numbering, what is still owed, their repayment by incoming money, and what the data mart
    ''' shows of them for the bidding.
    ''' </summary>
    Public NotInheritable Class DeptorDebtsBO

        Private Sub New()
        End Sub

        Private Const NotExcluded As String = "(DD.item_exclude IS NULL OR DD.item_exclude = @p1)"
        Private Const ByNumber As String = " ORDER BY DD.DebtNumber"

        Private Shared Function Find(ByVal condition As String, ByVal values As Object(), Optional ByVal transaction As IDbTransaction = Nothing, Optional ByVal connection As IDbConnection = Nothing) As DeptorsDebtDS
            Dim result As New DeptorsDebtDS()
            Dim adapter As New DeptorsDebtTableAdapter() With {.Transaction = transaction, .Connection = connection}
            adapter.FillBy(result.DeptorsDebt, condition, values)
            Return result
        End Function

#Region "Reading"

        ''' <summary>All debts of the procedure.</summary>
        Public Shared Function GetByManProcId(ByVal manProcId As Guid, Optional ByVal transaction As IDbTransaction = Nothing, Optional ByVal connection As IDbConnection = Nothing) As DeptorsDebtDS
            Return Find("DD.manproc_id = @p0" & ByNumber, {manProcId}, transaction, connection)
        End Function

        Public Shared Function GetByID(ByVal id As Guid, Optional ByVal transaction As IDbTransaction = Nothing) As DeptorsDebtDS
            Return Find("DD.ID = @p0", {id}, transaction)
        End Function

        ''' <summary>The debts of the procedure: those not excluded from the estate, or with withExcluded all.</summary>
        Public Shared Function GetDeptors(ByVal manProcId As Guid, Optional ByVal withExcluded As Boolean = False) As DeptorsDebtDS
            If withExcluded Then Return GetByManProcId(manProcId)
            Return Find("DD.manproc_id = @p0 AND " & NotExcluded & ByNumber, {manProcId, False})
        End Function

        ''' <summary>
        ''' The debts of the procedure, with a flag (a boolean column such as "in_report") only
        ''' those that have it set; an empty flag gives them all.
        ''' </summary>
        Public Shared Function GetFiltered(ByVal manProcId As Guid, ByVal flag As String) As DeptorsDebtDS
            If String.IsNullOrWhiteSpace(flag) Then Return GetByManProcId(manProcId)
            Dim column As DataColumn = New DeptorsDebtDS().DeptorsDebt.Columns(flag.Trim())
            If column Is Nothing OrElse column.DataType IsNot GetType(Boolean) Then Throw New ArgumentException("Нет такого признака дебиторской задолженности: " & flag, NameOf(flag))
            Return Find("DD.manproc_id = @p0 AND DD." & column.ColumnName & " = @p1" & ByNumber, {manProcId, True})
        End Function

        ''' <summary>The debts the debtor's debitors repaid (exacted) by the date.</summary>
        Public Shared Function GetDebtsCollection(ByVal manProcId As Guid, ByVal [date] As Date) As DeptorsDebtDS
            Return Find("DD.manproc_id = @p0 AND DD.ExactDate IS NOT NULL AND DD.ExactDate < @p1" & ByNumber, {manProcId, [date].Date.AddDays(1)})
        End Function

        ''' <summary>The greatest number of the procedure's debts (0 without one).</summary>
        Public Shared Function GetLastNumber(ByVal manProcId As Guid, Optional ByVal transaction As IDbTransaction = Nothing) As Long
            Dim value As Object = New BOQuery(transaction).Value("SELECT MAX(DebtNumber) FROM DeptorsDebt WHERE manproc_id = @p0", manProcId)
            Return If(value Is Nothing, 0L, Convert.ToInt64(value))
        End Function

        ''' <summary>
        ''' What is still owed on a debt: its sum less what the debitor repaid, what was exacted and
        ''' what was written off (each missing one read as 0); a debt without a sum owes nothing.
        ''' </summary>
        Public Shared Function GetCurrentSumm(ByVal row As DeptorsDebtDS.DeptorsDebtRow) As Double
            Dim sum As Double = If(row.IsSummNull(), 0.0, row.Summ)
            If sum = 0.0 Then Return 0.0
            Dim repaid As Double = If(row.Issum_repaid_debtorNull(), 0.0, row.sum_repaid_debtor)
            Dim exacted As Double = If(row.Issum_exactedNull(), 0.0, CDbl(row.sum_exacted))
            Dim debited As Double = If(row.Issum_debitedNull(), 0.0, CDbl(row.sum_debited))
            Return sum - repaid - exacted - debited
        End Function

        ''' <summary>A new debt row of the data set (not yet added) with a new id.</summary>
        Public Shared Function NewDeptorsDebtRow(ByVal ds As DeptorsDebtDS) As DeptorsDebtDS.DeptorsDebtRow
            Dim row As DeptorsDebtDS.DeptorsDebtRow = ds.DeptorsDebt.NewDeptorsDebtRow()
            row.ID = Guid.NewGuid()
            Return row
        End Function

#End Region

#Region "Writing"

        Public Shared Sub Create(ByVal ds As DeptorsDebtDS, Optional ByVal transaction As IDbTransaction = Nothing)
            Save(ds, transaction)
        End Sub

        Public Shared Sub Update(ByVal ds As DeptorsDebtDS, Optional ByVal transaction As IDbTransaction = Nothing)
            Save(ds, transaction)
        End Sub

        Private Shared Sub Save(ByVal ds As DeptorsDebtDS, ByVal transaction As IDbTransaction)
            For Each row As DeptorsDebtDS.DeptorsDebtRow In ds.DeptorsDebt
                If row.RowState = DataRowState.Added AndAlso row.IsNull("ID") Then row.ID = Guid.NewGuid()
            Next
            Call New DeptorsDebtTableAdapter() With {.Transaction = transaction}.Update(ds.DeptorsDebt)
        End Sub

        Public Shared Sub Delete(ByVal id As Guid, Optional ByVal transaction As IDbTransaction = Nothing)
            Call New BOQuery(transaction).Run("DELETE FROM DeptorsDebt WHERE ID = @p0", id)
        End Sub

        ''' <summary>
        ''' Books an incoming payment that repays a debt (the transaction's debtor_debt_id): the
        ''' amount is added to what the debitor repaid.
        ''' </summary>
        Public Shared Sub UpdateDebtorDebtByAccountTransactionRow(ByVal transactionRow As AccountDS.AccountTransactionRow, ByVal amount As Decimal, Optional ByVal transaction As IDbTransaction = Nothing)
            If transactionRow.Isdebtor_debt_idNull() Then Return
            Call New BOQuery(transaction).Run("UPDATE DeptorsDebt SET sum_repaid_debtor = COALESCE(sum_repaid_debtor, 0) + @p0 WHERE ID = @p1", CDbl(amount), transactionRow.debtor_debt_id)
        End Sub

        ''' <summary>Marks whether files are attached to a debt.</summary>
        Public Shared Sub UpdateHasPinnedFile(ByVal id As Guid, ByVal hasPinnedFile As Boolean, Optional ByVal transaction As IDbTransaction = Nothing)
            Call New BOQuery(transaction).Run("UPDATE DeptorsDebt SET has_pinned_file = @p0 WHERE ID = @p1", hasPinnedFile, id)
        End Sub

        ''' <summary>Clears the attached-files mark of all debts (before the files are counted again).</summary>
        Public Shared Sub UpdateHasPinnedFileAllToFalse()
            Call New BOQuery().Run("UPDATE DeptorsDebt SET has_pinned_file = @p0", False)
        End Sub

#End Region

#Region "Data mart: bidding"

        ''' <summary>The procedure's debts with whether the data mart shows each for the bidding.</summary>
        Public Shared Function GetDMItemsForBiddingIdsAndStatus(ByVal manProcId As Guid) As Dictionary(Of Guid, Boolean)
            Dim table As New DataTable()
            Call New BOQuery().Fill(table, "SELECT ID, at_dm_for_bidding FROM DeptorsDebt WHERE manproc_id = @p0", manProcId)
            Return table.Rows.Cast(Of DataRow)().ToDictionary(Function(r) DirectCast(r("ID"), Guid), Function(r) Not r.IsNull("at_dm_for_bidding") AndAlso CBool(r("at_dm_for_bidding")))
        End Function

        ''' <summary>Marks the debts as shown (or no longer shown) on the data mart for the bidding.</summary>
        Public Shared Sub UpdateAtDMForBiddingByItemId(ByVal ids As IEnumerable(Of Guid), ByVal atDataMart As Boolean)
            If ids Is Nothing Then Return
            Dim list As List(Of Guid) = ids.Distinct().ToList()
            If list.Count = 0 Then Return
            Dim values As New List(Of Object) From {atDataMart}
            values.AddRange(list.Cast(Of Object)())
            Call New BOQuery().Run("UPDATE DeptorsDebt SET at_dm_for_bidding = @p0 WHERE ID IN (" &
                String.Join(", ", list.Select(Function(g, i) "@p" & (i + 1))) & ")", values.ToArray())
        End Sub

        ''' <summary>
        ''' The procedure's debts offered for the bidding (not excluded, not sold) in the form the
        ''' data mart takes the objects: the debitor's name, address and INN, the sum as the price,
        ''' the stage, region and classification, and to whom they are shown.
        ''' </summary>
        Public Shared Function GetDatamartItemsForBidding(ByVal manProcId As Guid) As ItemsForBiddingDS
            Dim result As New ItemsForBiddingDS()
            Dim debts As DeptorsDebtDS = Find("DD.manproc_id = @p0 AND " & NotExcluded & " AND (DD.item_sold IS NULL OR DD.item_sold = @p2)" & ByNumber, {manProcId, False, False})
            For Each debt As DeptorsDebtDS.DeptorsDebtRow In debts.DeptorsDebt
                Dim item As ItemsForBiddingDS.ItemsForBiddingRow = result.ItemsForBidding.NewItemsForBiddingRow()
                item.item_id = debt.ID
                item.is_debtor_debt = True
                item.group_id = DBCommon.GetGuid(DBCommon.SystemItemGroups.DeptorsDebt)
                If Not debt.IsDebitorNameNull() Then item.name = debt.DebitorName
                If Not debt.IsDebitorAddressNull() Then item.debitor_address = debt.DebitorAddress
                If Not debt.IsinnNull() Then item.debitor_inn = debt.inn
                If Not debt.IscommentNull() Then item.comment = debt.comment
                If Not debt.IsSummNull() Then item.price_permanent = debt.Summ
                item.price_estimation = If(debt.IsDebtValueNull(), If(debt.IsSummNull(), 0.0, debt.Summ), CDbl(debt.DebtValue))
                item.quantity = 1
                If Not debt.Isfedresurs_class_jsonNull() Then item.fedresurs_class_json = debt.fedresurs_class_json
                If Not debt.Isregion_codeNull() Then item.region_code = debt.region_code
                If Not debt.Isbidding_stage_idNull() Then item("bidding_stage_id") = ConvertTo(item.Table.Columns("bidding_stage_id"), debt.bidding_stage_id)
                item("recepient_all") = ConvertTo(item.Table.Columns("recepient_all"), Not debt.Isrecepients_to_allNull() AndAlso debt.recepients_to_all)
                item.recepient_pro = Not debt.Isrecepients_to_proNull() AndAlso debt.recepients_to_pro
                If Not debt.Isrecepient_pro_jsonNull() Then item.recepient_pro_json = debt.recepient_pro_json
                result.ItemsForBidding.AddItemsForBiddingRow(item)
            Next
            result.AcceptChanges()
            Return result
        End Function

        ''' <summary>A value in the column's type where the DataSet keeps it differently (else DBNull).</summary>
        Private Shared Function ConvertTo(ByVal column As DataColumn, ByVal value As Object) As Object
            Try
                Return Convert.ChangeType(value, column.DataType)
            Catch ex As Exception When TypeOf ex Is InvalidCastException OrElse TypeOf ex Is FormatException
                Return DBNull.Value
            End Try
        End Function

        ''' <summary>To whom the data mart shows each debt of the procedure (all, chosen professionals and which).</summary>
        Public Shared Function GetRecepientsInfoByManprocId(ByVal manProcId As Guid) As ItemsForBiddingDS.DebtorsDebtRecepientsDataTable
            Dim result As New ItemsForBiddingDS()
            Call New BOQuery().Fill(result.DebtorsDebtRecepients, "SELECT ID, recepients_to_all, recepients_to_pro, recepient_pro_json FROM DeptorsDebt WHERE manproc_id = @p0 ORDER BY DebtNumber", manProcId)
            result.AcceptChanges()
            Return result.DebtorsDebtRecepients
        End Function

        ''' <summary>Saves to whom the data mart shows the changed debts.</summary>
        Public Shared Sub UpdateRecepientsInfo(ByVal table As ItemsForBiddingDS.DebtorsDebtRecepientsDataTable)
            Dim query As New BOQuery()
            For Each row As ItemsForBiddingDS.DebtorsDebtRecepientsRow In table.Select(Nothing, Nothing, DataViewRowState.ModifiedCurrent)
                query.Run("UPDATE DeptorsDebt SET recepients_to_all = @p0, recepients_to_pro = @p1, recepient_pro_json = @p2 WHERE ID = @p3",
                    row("recepients_to_all"), row("recepients_to_pro"), row("recepient_pro_json"), row.ID)
                row.AcceptChanges()
            Next
        End Sub

#End Region

    End Class

End Namespace
