Imports GARTARO.Domain
Imports OBVEVO.Data.AccountDSTableAdapters

Namespace BO

    ''' <summary>
    ''' The accounts of the procedures (Account): groups, the main account, the opening balance a
    ''' new account gets, the remainder made of its operations.
    ''' </summary>
    Public NotInheritable Class AccountBO

        ''' <summary>The groups of accounts (Account.account_group), as AccountingGroupsEnum numbers them.</summary>
        Public Enum AccountGroups
            ''' <summary>The manager's own funds.</summary>
            Self = AccountingGroupsEnum.OwnFoundsAU
            Main = AccountingGroupsEnum.DebtorsFounds
            Cash = AccountingGroupsEnum.Cashbox
            Pledge = AccountingGroupsEnum.Mortgage
            ''' <summary>The deposits of bidders.</summary>
            Claims = AccountingGroupsEnum.Makings
        End Enum

        Private Sub New()
        End Sub

        Private Shared Function Adapter(Optional ByVal transaction As IDbTransaction = Nothing, Optional ByVal connection As IDbConnection = Nothing) As AccountTableAdapter
            Return New AccountTableAdapter() With {.Transaction = transaction, .Connection = connection}
        End Function

        ''' <summary>A new account row of the data set (not yet added): new id, shown in the report.</summary>
        Public Shared Function NewAccountRow(ByVal ds As AccountDS) As AccountDS.AccountRow
            Dim row As AccountDS.AccountRow = ds.Account.NewAccountRow()
            row.account_id = Guid.NewGuid()
            row.inreport = True
            row.is_main = False
            Return row
        End Function

        ''' <summary>
        ''' Saves the new accounts of the data set, each with its opening balance (an operation of
        ''' kind Zero dated today), and returns the id of the first.
        ''' </summary>
        Public Shared Function Create(ByVal ds As AccountDS, ByVal startBalance As Decimal, Optional ByVal transaction As IDbTransaction = Nothing) As Guid
            Dim added As List(Of AccountDS.AccountRow) = ds.Account.Where(Function(r) r.RowState = DataRowState.Added OrElse r.RowState = DataRowState.Detached).ToList()
            Dim id As Guid = SaveNew(Adapter(transaction), ds.Account, "account_id")
            Dim opening As New AccountDS()
            For Each account As AccountDS.AccountRow In added
                Dim row As AccountDS.AccountTransactionRow = AccountTransactionBO.NewAccountTransactionRow(opening)
                row.account_id = account.account_id
                row.transaction_type = DBCommon.AccountingTypeEnum.Zero
                row.amount = startBalance
                row.payment_date = row.transaction_date
                opening.AccountTransaction.AddAccountTransactionRow(row)
            Next
            AccountTransactionBO.Update(opening, transaction)
            Return id
        End Function

        Public Shared Sub Update(ByVal ds As AccountDS)
            Adapter().Update(ds.Account)
        End Sub

        Public Shared Sub UpdateAll(ByVal ds As AccountDS, Optional ByVal transaction As IDbTransaction = Nothing)
            Adapter(transaction).Update(ds.Account)
        End Sub

        ''' <summary>Deletes an account with its operations.</summary>
        Public Shared Sub Delete(ByVal accountId As Guid)
            Dim query As New BOQuery()
            query.Run("DELETE FROM AccountTransaction WHERE account_id = @p0", accountId)
            query.Run("DELETE FROM Account WHERE account_id = @p0", accountId)
        End Sub

        Public Shared Function GetAll(ByVal manProcId As Guid, Optional ByVal transaction As IDbTransaction = Nothing, Optional ByVal connection As IDbConnection = Nothing) As AccountDS
            Dim result As New AccountDS()
            Adapter(transaction, connection).FillByManProcId(result.Account, manProcId)
            Return result
        End Function

        ''' <summary>The accounts of all procedures.</summary>
        Public Shared Function GetAllForSearch() As AccountDS
            Dim result As New AccountDS()
            Adapter().Fill(result.Account)
            Return result
        End Function

        ''' <summary>An account with its operations.</summary>
        Public Shared Function GetById(ByVal accountId As Guid) As AccountDS
            Return GetByIdWithoutOpenTransaction(accountId, Nothing)
        End Function

        ''' <summary>An account with its operations, read in the caller's transaction (none opened here).</summary>
        Public Shared Function GetByIdWithoutOpenTransaction(ByVal accountId As Guid, Optional ByVal transaction As IDbTransaction = Nothing) As AccountDS
            Dim result As New AccountDS()
            Adapter(transaction).FillById(result.Account, accountId)
            Call New AccountTransactionTableAdapter() With {.Transaction = transaction}.FillByAccountId(result.AccountTransaction, accountId)
            Return result
        End Function

        Public Shared Function GetByGroupAndManprocId(ByVal manProcId As Guid, ByVal group As AccountingGroupsEnum, Optional ByVal transaction As IDbTransaction = Nothing) As AccountDS
            Dim result As New AccountDS()
            Adapter(transaction).FillByGroup(result.Account, manProcId, CInt(group))
            Return result
        End Function

        Public Shared Function GetAccountsByManProcIdAndShowInAccountingSummary(ByVal manProcId As Guid, ByVal show As Boolean, Optional ByVal transaction As IDbTransaction = Nothing) As AccountDS
            Dim result As New AccountDS()
            Adapter(transaction).FillByShowInSummary(result.Account, manProcId, show)
            Return result
        End Function

        Public Shared Sub UpdateShowInAccountingSummary(ByVal row As AccountDS.AccountRow, Optional ByVal transaction As IDbTransaction = Nothing)
            Adapter(transaction).UpdateColumn(row.account_id, "is_show_in_accounting_summary", If(row.Isis_show_in_accounting_summaryNull(), CObj(DBNull.Value), row.is_show_in_accounting_summary))
        End Sub

        ''' <summary>Makes an account the procedure's main one (and the others not).</summary>
        Public Shared Sub SetMainAccount(ByVal accountId As Guid)
            Call New BOQuery().Run("UPDATE Account SET is_main = (account_id = @p0) WHERE manproc_id = (SELECT A.manproc_id FROM Account AS A WHERE A.account_id = @p0)", accountId)
        End Sub

        ''' <summary>Shows or hides all operations of an account in the report, as the account now is.</summary>
        Public Shared Sub UpdateAllLinkedTransactionsReportVisibility(ByVal accountId As Guid, ByVal inReport As Boolean, Optional ByVal transaction As IDbTransaction = Nothing)
            Call New AccountTransactionTableAdapter() With {.Transaction = transaction}.UpdateColumn("account_id", accountId, "show_in_report", inReport)
        End Sub

        ''' <summary>The remainder of an account on a day: its counted operations paid up to that day.</summary>
        Public Shared Function CalculateRestAmount(ByVal accountId As Guid, ByVal atDate As Date) As Decimal
            Return GetById(accountId).AccountTransaction.Where(Function(r) Not r.IsamountNull() AndAlso
                AccountTransactionBO.Counts(If(r.Istransaction_typeNull(), 0, r.transaction_type), Not r.Isoutcome_is_confirmedNull() AndAlso r.outcome_is_confirmed) AndAlso
                If(r.Ispayment_dateNull(), r.transaction_date, r.payment_date).Date <= atDate.Date).Sum(Function(r) r.amount)
        End Function

        ''' <summary>
        ''' Makes a copy of another procedure's account in this procedure, whose opening balance
        ''' is the account's remainder today.
        ''' </summary>
        Public Shared Sub CopyAccountWithStartBalance(ByVal account As AccountDS.AccountRow, ByVal manProcId As Guid)
            Dim ds As New AccountDS()
            Dim copy As AccountDS.AccountRow = NewAccountRow(ds)
            For Each column As DataColumn In ds.Account.Columns
                If column.ColumnName <> "account_id" AndAlso account.Table.Columns.Contains(column.ColumnName) Then copy(column.ColumnName) = account(column.ColumnName)
            Next
            copy.manproc_id = manProcId
            ds.Account.AddAccountRow(copy)
            Create(ds, CalculateRestAmount(account.account_id, Date.Today))
        End Sub

    End Class

End Namespace
