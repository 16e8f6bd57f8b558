Imports OBVEVO.Data.DeptorAccountDSTableAdapters
Imports GARTARO.Domain.Debtor.BankAccount

Namespace BO

    ''' <summary>
    ''' The debtor's bank accounts (DeptorAccount rows), read with the bank's name and address.
    ''' account_type is what an account is appointed for (DBCommon.AccountTypeEnum: 1 main,
    ''' 3 pledge, 4 deposits …), and the accounting groups of the procedure (Account.account_group)
    ''' carry the same numbers.
    ''' </summary>
    Partial Public NotInheritable Class DeptorAccountBO

        Private Sub New()
        End Sub

        Private Shared Function Find(ByVal condition As String, ByVal values As Object(), Optional ByVal transaction As IDbTransaction = Nothing, Optional ByVal connection As IDbConnection = Nothing) As DeptorAccountDS
            Dim result As New DeptorAccountDS()
            Dim adapter As New DeptorAccountTableAdapter() With {.Transaction = transaction, .Connection = connection}
            adapter.FillBy(result.DeptorAccount, condition, values)
            Return result
        End Function

        Private Const OfProcedure As String = "DA.deptor_id IN (SELECT MP.deptor_id FROM ManagerProcedure AS MP WHERE MP.manproc_id = @p0)"
        Private Const Ordered As String = " ORDER BY DA.open_date, DA.account"

        Public Shared Function GetAll() As DeptorAccountDS
            Return Find("ORDER BY DA.deptor_id, DA.open_date, DA.account", {})
        End Function

        Public Shared Function GetById(ByVal deptorAccountId As Guid, Optional ByVal transaction As IDbTransaction = Nothing) As DeptorAccountDS
            Return Find("DA.deptor_account_id = @p0", {deptorAccountId}, transaction)
        End Function

        Public Shared Function GetByDeptorId(ByVal deptorId As Guid, Optional ByVal connection As IDbConnection = Nothing) As DeptorAccountDS
            Return Find("DA.deptor_id = @p0" & Ordered, {deptorId}, Nothing, connection)
        End Function

        ''' <summary>The debtor's accounts appointed for the given purpose (DBCommon.AccountTypeEnum).</summary>
        Public Shared Function GetByDeptorIdAndAccountType(ByVal deptorId As Guid, ByVal accountType As Integer) As DeptorAccountDS
            Return Find("DA.deptor_id = @p0 AND DA.account_type = @p1" & Ordered, {deptorId, accountType})
        End Function

        ''' <summary>The debtor's accounts in the given bank.</summary>
        Public Shared Function GetByDeptorIdAndAccountContactId(ByVal deptorId As Guid, ByVal accountContactId As Guid) As DeptorAccountDS
            Return Find("DA.deptor_id = @p0 AND DA.account_contact_id = @p1" & Ordered, {deptorId, accountContactId})
        End Function

        ''' <summary>The debtor's account with the given number.</summary>
        Public Shared Function GetByAccount(ByVal accountNumber As String, ByVal deptorId As Guid) As DeptorAccountDS
            Return Find("DA.account = @p0 AND DA.deptor_id = @p1", {accountNumber, deptorId})
        End Function

        ''' <summary>The accounts of the procedure's debtor.</summary>
        Public Shared Function GetByManprocId(ByVal manProcId As Guid) As DeptorAccountDS
            Return Find(OfProcedure & Ordered, {manProcId})
        End Function

        ''' <summary>The accounts of the procedure's debtor with their bank's name and address.</summary>
        Public Shared Function GetByManprocIdWithContactInfo(ByVal manProcId As Guid) As DeptorAccountDS
            Return GetByManprocId(manProcId)
        End Function

        ''' <summary>Whether the procedure's debtor has a main account (appointment 1).</summary>
        Public Shared Function HasMainDeptorAccount(ByVal manProcId As Guid) As Boolean
            Return Find(OfProcedure & " AND DA.account_type = @p1", {manProcId, CInt(DBCommon.AccountTypeEnum.Main)}).DeptorAccount.Count > 0
        End Function

        ''' <summary>
        ''' The accounts of the procedure's debtor a bank statement can be booked to: not closed,
        ''' appointed main, pledge or deposits, with an accounting group of the same kind in the
        ''' procedure.
        ''' </summary>
        Public Shared Function GetNotClosedWithAppointByAccountGroupAndManprocId(ByVal manProcId As Guid) As DeptorAccountDS
            Return Find(OfProcedure & " AND (DA.is_close IS NULL OR DA.is_close = @p1) AND DA.account_type IN (@p2, @p3, @p4)" &
                " AND EXISTS (SELECT 1 FROM Account AS A WHERE A.manproc_id = @p5 AND A.account_group = CASE DA.account_type WHEN @p2 THEN @p6 WHEN @p3 THEN @p7 ELSE @p8 END)" & Ordered,
                {manProcId, False, CInt(DBCommon.AccountTypeEnum.Main), CInt(DBCommon.AccountTypeEnum.Pledge), CInt(DBCommon.AccountTypeEnum.Earnest), manProcId,
                 CInt(GARTARO.Domain.AccountingGroupsEnum.DebtorsFounds), CInt(GARTARO.Domain.AccountingGroupsEnum.Mortgage), CInt(GARTARO.Domain.AccountingGroupsEnum.Makings)})
        End Function

        ''' <summary>
        ''' The debtor's accounts in the form the bank request documents take them: number, bank
        ''' and its requisites, appointment, status (open, closed, blocked with the date).
        ''' </summary>
        Public Shared Function GetDebtorAccountsInfo(ByVal deptorId As Guid) As List(Of Object)
            Dim result As New List(Of Object)
            Dim banks As New Dictionary(Of Guid, ContactDS.ContactRow)
            For Each row As DeptorAccountDS.DeptorAccountRow In GetByDeptorId(deptorId).DeptorAccount
                Dim account As New DebtorBankAccount With {
                    .DebtorBankAccountId = row.deptor_account_id.ToString(),
                    .BankContactId = If(row.Isaccount_contact_idNull(), String.Empty, row.account_contact_id.ToString()),
                    .BankName = If(row.Isbank_fullnameNull(), String.Empty, row.bank_fullname),
                    .BankAccountNumber = If(row.IsaccountNull(), String.Empty, row.account),
                    .BankAccountType = If(row.Isaccount_formNull(), String.Empty, row.account_form),
                    .BankAccountDateOpen = If(row.Isopen_dateNull(), String.Empty, row.open_date.ToString("dd.MM.yyyy")),
                    .IsBankAccountClosed = Not row.Isis_closeNull() AndAlso row.is_close,
                    .IsBankAccountBlocked = Not row.Isis_blockedNull() AndAlso row.is_blocked,
                    .BankAccountPurpose = If(row.Isaccount_typeNull(), "0", row.account_type.ToString()),
                    .Notes = If(row.Isaccount_noteNull(), String.Empty, row.account_note),
                    .StartingBalance = If(row.Isstarting_balanceNull(), String.Empty, row.starting_balance.ToString("0.00")),
                    .BalanceOnDate = If(row.Isbalance_on_dateNull(), String.Empty, row.balance_on_date.ToString("dd.MM.yyyy"))}
                account.BankAccountStatus = "Открыт"
                If account.IsBankAccountClosed Then
                    account.BankAccountStatus = "Закрыт"
                    account.BankAccountDateClose = If(row.Isclose_dateNull(), String.Empty, row.close_date.ToString("dd.MM.yyyy"))
                End If
                If account.IsBankAccountBlocked Then
                    account.BankAccountStatus = "Заблокирован"
                    account.BankAccountDateClose = If(row.Isblocked_dateNull(), String.Empty, row.blocked_date.ToString("dd.MM.yyyy"))
                End If
                If Not row.Isaccount_contact_idNull() Then
                    Dim bank As ContactDS.ContactRow = Nothing
                    If Not banks.TryGetValue(row.account_contact_id, bank) Then
                        bank = ContactBO.GetById(row.account_contact_id).Contact.FirstOrDefault()
                        banks(row.account_contact_id) = bank
                    End If
                    If bank IsNot Nothing Then
                        account.Inn = Text(bank, "inn")
                        account.Ogrn = Text(bank, "ogrn")
                        account.Kpp = Text(bank, "kpp")
                        account.Bik = Text(bank, "bank_bik")
                        account.Korrschet = Text(bank, "bank_korrschet")
                        account.Address = Common.StringUtils.Address(Text(bank, "post_index"), Text(bank, "region1"), Text(bank, "city"), Text(bank, "a_address"), Common.StringUtils.AddressForm.Full)
                        account.Addressf = Common.StringUtils.Address(Text(bank, "post_index2"), Text(bank, "region2"), Text(bank, "city2"), Text(bank, "a_address2"), Common.StringUtils.AddressForm.Full)
                        account.Phone = Text(bank, "phone")
                        account.Director = Text(bank, "director")
                    End If
                End If
                result.Add(account)
            Next
            Return result
        End Function

        Private Shared Function Text(ByVal row As DataRow, ByVal column As String) As String
            If Not row.Table.Columns.Contains(column) OrElse row.IsNull(column) Then Return String.Empty
            Return row(column).ToString()
        End Function

#Region "Writing"

        ''' <summary>Saves the accounts added to the data set.</summary>
        Public Shared Sub Create(ByVal ds As DeptorAccountDS, Optional ByVal transaction As IDbTransaction = Nothing)
            Save(ds, transaction)
        End Sub

        ''' <summary>Saves the data set's changed accounts.</summary>
        Public Shared Sub Update(ByVal ds As DeptorAccountDS, Optional ByVal transaction As IDbTransaction = Nothing)
            Save(ds, transaction)
        End Sub

        ''' <summary>Saves all the data set's changes: added, changed and deleted accounts.</summary>
        Public Shared Sub UpdateAll(ByVal ds As DeptorAccountDS, Optional ByVal transaction As IDbTransaction = Nothing)
            Save(ds, transaction)
        End Sub

        Private Shared Sub Save(ByVal ds As DeptorAccountDS, ByVal transaction As IDbTransaction)
            For Each row As DeptorAccountDS.DeptorAccountRow In ds.DeptorAccount
                If row.RowState = DataRowState.Added AndAlso row.Isdeptor_account_idNull() Then row.deptor_account_id = Guid.NewGuid()
            Next
            Call New DeptorAccountTableAdapter() With {.Transaction = transaction}.Update(ds.DeptorAccount)
        End Sub

#End Region

    End Class

End Namespace
