' Specializes ObjectsHome for importing income and expense transactions. It holds a default
' account, and it creates an AccountTransactionCommit as the import transaction. While a preview
' row is built, it gives a row with no account the default one. It then looks for an open debtor
' bank account whose type matches that account's group. The lookup loads the procedure's accounts
' by name and its debtor's bank accounts, maps the group to an account type, and takes the first
' open bank account of that type.
Imports OBVEVO.Data
Imports OBVEVO.Common.CS
Imports GARTARO.Domain
Imports App.CreditorImport

Namespace OBVEVO.Interop
Public Class AccountTransactionsHome
    Inherits ObjectsHome

    ''' <summary>
    ''' The account given to preview rows that arrive without one; it is set only in the
    ''' constructor.
    ''' </summary>
    Protected _default_account As GALRIRIX.Economic.Import.UIParameter
    Public Function GetDefaultAccount() As GALRIRIX.Economic.Import.UIParameter
        Return _default_account
    End Function

    Public Sub New(ByVal connection As IDbConnection, manproc_id As Guid, default_account As GALRIRIX.Economic.Import.UIParameter)
        MyBase.New(connection, manproc_id)
        _default_account = default_account
    End Sub

    Protected Overrides Function CreateTransaction(connection As System.Data.IDbConnection) As BLL.ITransaction
        Return New AccountTransactionCommit(Me, connection)
    End Function

    Protected Overrides Sub DoPreviewRow(row As GALRIRIX.Economic.Import.PreviewRowBase)
        ' Preview does nothing unless a default account was supplied; ImportAccountTransactions
        ' passes one that is never Nothing.
        If _default_account IsNot Nothing Then
            Dim at As GALRIRIX.Economic.Objects.AccountTransactions.AccountTransaction = CType(row.Item, GALRIRIX.Economic.Objects.AccountTransactions.AccountTransaction)
            If at.Account Is Nothing Then
                at.Account = _default_account
            End If

            ' The debtor account is resolved from the account's name; when no match is found,
            ' DeptorAccount is left as it was.
            Dim da As DeptorAccountDS.DeptorAccountRow = GetDeptorAccount(at.Account.Name)
            If da IsNot Nothing Then
                ' The display text is the bank's full name and the account joined by " - ", with
                ' the debtor-account id carried in Id.
                at.DeptorAccount = New GALRIRIX.Economic.Import.UIParameter(String.Format("{0} - {1}", da.bank_fullname, da.account)) With {.Id = da.deptor_account_id}
            End If
        End If
    End Sub

    Private Function GetDeptorAccount(account_name As String) As DeptorAccountDS.DeptorAccountRow
        ' Takes the debtor from the first manager-procedure row, so such a row must exist for
        ' _manproc_id. It then loads that debtor's bank accounts and all accounts of the
        ' procedure.
        Dim deptor_account_ds As DeptorAccountDS = Data.BO.DeptorAccountBO.GetByDeptorId(Data.BO.ManagerProcedureBO.GetByManProcId(_manproc_id).ManagerProcedure(0).deptor_id, Nothing)
        Dim account_ds As AccountDS = BO.AccountBO.GetAll(_manproc_id, Nothing, Nothing)
        If Not String.IsNullOrEmpty(account_name) Then
            Dim account As AccountDS.AccountRow = Nothing
            ' The loop does not stop at a match, so if several accounts share the name, the last
            ' one in table order is used.
            For Each acc As AccountDS.AccountRow In account_ds.Account
                If (acc.account_name = account_name) Then
                    account = acc
                End If
            Next
            If account Is Nothing Then
                Return Nothing
            End If
            Dim deptor_account As DeptorAccountDS.DeptorAccountRow = Nothing

            If Not account.Isaccount_groupNull Then
                ' Only these three groups map to a debtor-account type; any other group, or a null
                ' group, ends in Nothing.
                Select Case account.account_group
                    Case AccountingGroupsEnum.Makings
                        deptor_account = GetDeptorAccount(deptor_account_ds, DBCommon.AccountTypeEnum.Earnest)
                    Case AccountingGroupsEnum.Mortgage
                        deptor_account = GetDeptorAccount(deptor_account_ds, DBCommon.AccountTypeEnum.Pledge)
                    Case AccountingGroupsEnum.DebtorsFounds
                        deptor_account = GetDeptorAccount(deptor_account_ds, DBCommon.AccountTypeEnum.Main)
                End Select
            End If

            If deptor_account IsNot Nothing Then
                Return deptor_account
            End If
        End If
        Return Nothing
    End Function

    Private Function GetDeptorAccount(deptor_account_ds As DeptorAccountDS, account_type As DBCommon.AccountTypeEnum) As DeptorAccountDS.DeptorAccountRow
        For Each row As DeptorAccountDS.DeptorAccountRow In deptor_account_ds.DeptorAccount
            ' Rows with no type and closed rows are skipped; the first open row of the requested
            ' type, in table order, is returned.
            If Not row.Isaccount_typeNull AndAlso Not row.is_close AndAlso CType(row.account_type, DBCommon.AccountTypeEnum) = account_type Then
                Return row
            End If
        Next
        Return Nothing
    End Function
End Class
End Namespace
