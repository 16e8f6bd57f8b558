Namespace InternalDSTableAdapters

    ''' <summary>
    ''' Reads the accounting views of a procedure (InternalDS tables AccountingAll, AccountingIncome,
    ''' AccountingOutcome, AccountingSummary): its accounts' operations with the account's name,
    ''' its inreport flag and the operation's name (op) by transaction_type.
    ''' Amounts are as stored: incomes positive, expenses negative, the two legs of a transfer
    ''' with opposite signs. The tables use the plain table names, as users' filters do.
    ''' </summary>
    Public Class AccountingTableAdapter
        Inherits TableAdapterBase

        Public Const SelectText As String = "SELECT AccountTransaction.*, AccountTransaction.subcategory AS _subcategory, Account.account_name, Account.inreport," &
            " CASE AccountTransaction.transaction_type WHEN 1 THEN 'Доход' WHEN 2 THEN 'Расход' WHEN 3 THEN 'Перенос денежных средств'" &
            " WHEN 4 THEN 'Корректировка' WHEN 5 THEN 'Начальное сальдо' END AS op" &
            " FROM AccountTransaction INNER JOIN Account ON Account.account_id = AccountTransaction.account_id"

        ''' <summary>The operations of a procedure, of one of its accounts (all for Guid.Empty); @p0, @p1.</summary>
        Public Const OfAccount As String = "Account.manproc_id = @p0 AND (@p1 = '00000000-0000-0000-0000-000000000000' OR Account.account_id = @p1)"

        Public Sub New()
            MyBase.New("AccountTransaction", SelectText, "transaction_id")
        End Sub

        ''' <summary>The operations of a procedure's account (all accounts for Guid.Empty) that meet a condition; its values from @p2 on.</summary>
        Public Function FillByAccount(ByVal table As DataTable, ByVal manProcId As Guid, ByVal accountId As Guid, ByVal condition As String, ByVal ParamArray values As Object()) As Integer
            Return FillWhere(table, OfAccount & If(String.IsNullOrEmpty(condition), "", " AND " & condition) &
                             " ORDER BY AccountTransaction.payment_date DESC, AccountTransaction.transaction_date DESC", {CObj(manProcId), CObj(accountId)}.Concat(values).ToArray())
        End Function

    End Class

End Namespace
