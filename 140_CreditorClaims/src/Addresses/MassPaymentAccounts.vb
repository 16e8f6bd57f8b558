' Loads a manager procedure's account groups, each with its summed transaction amount, and a
' debtor's bank accounts for mass payments. It also lets the user add a debtor account through a
' dialog. BuildAccountModel is the entry point: it calls LoadAccountGroups and LoadAccounts on the
' shared connection. Each loader runs one parameterised query from a private SQL builder and maps
' every row through a factory driven by column names. ShowDebtorAccountDialog runs the account
' form, converts the entered account with ToMassPaymentAccount and returns it as JSON text. Both
' loaders catch and log any exception and return the rows read before it, instead of throwing.
Imports System.Text
Imports OBVEVO.Domain
Imports OBVEVO.Domain.Debtor.[Interface]
Imports OBVEVO.Data
Imports System.Data
Imports GARTARO.Data.CS.Debtor.Model
Imports GARTARO.Domain.Debtor.Reference
Imports GARTARO.Domain.Debtor.BankAccount
Imports OBVEVO.Common
Imports OBVEVO.Data.Interfaces
Imports OBVEVO.Domain.MassPayment
Imports GARTARO.Data.CS.Debtor.Forms
Imports Newtonsoft.Json

Namespace Addresses
Public Class MassPaymentAccounts
    Private Shared ReadOnly log As log4net.ILog = log4net.LogManager.GetLogger(GetType(MassPaymentAccounts))

#Region "Private Methods"

    ''' <summary>
    ''' Selects accounts of one manager procedure whose group is 1, 2 or NULL. The LEFT JOIN keeps
    ''' accounts with no transactions, whose SUM is then NULL, so Create leaves Sum unset. For
    ''' example, transactions of 100 and -30 give account_sum 70.
    ''' </summary>
    Private Shared Function GetManagerAccountsSqlText() As String
        Return "SELECT acc.account_id AS account_id, acc.account_name AS account_name, acc.account_group AS account_group, SUM(act.amount) AS account_sum" +
        " FROM Account AS acc" +
        " LEFT JOIN AccountTransaction AS act ON act.account_id = acc.account_id" +
        " WHERE (acc.account_group = 1 OR acc.account_group = 2 OR acc.account_group IS NULL) AND acc.manproc_id = @manproc_id" +
        " GROUP BY acc.account_id, acc.account_name, acc.account_group "
    End Function

    ''' <summary>
    ''' Selects the debtor's accounts of type 0 or 1. The LEFT JOIN keeps accounts with no linked
    ''' contact; their bankname is NULL and BankName stays at its default.
    ''' </summary>
    Private Shared Function GetSql() As String
        Return "SELECT c.lastname AS bankname," +
      " da.deptor_account_id AS debtor_account_id," +
      " da.account AS account_number," +
      " da.account_type AS account_type" +
      " FROM DeptorAccount AS da" +
        " LEFT JOIN Contact AS c ON c.contact_id = da.account_contact_id" +
        " WHERE da.deptor_id = @debtor_id AND (da.account_type = 1 OR da.account_type = 0)"
    End Function

    ''' <summary>
    ''' Maps by column name, not ordinal, so SELECT order does not matter and unknown columns are
    ''' ignored. NULL columns are skipped and leave the property at its default. account_group is
    ''' cast straight to the enum, so the column must hold an integer.
    ''' </summary>
    Private Shared Function Create(reader As IDataReader) As MassPaymentAccountGroupInfo
        Dim info As New MassPaymentAccountGroupInfo
        For i As Integer = 0 To reader.FieldCount - 1
            If Not reader.IsDBNull(i) Then
                Select Case reader.GetName(i)
                    Case "account_id"
                        info.Id = reader.GetGuid(i)
                    Case "account_name"
                        info.Name = reader.GetString(i)
                    Case "account_group"
                        info.GroupType = CType(reader.GetInt32(i), MassPaymentAccountGroupInfo.MassPaymentAccountGroupType)
                    Case "account_sum"
                        info.Sum = reader.GetDecimal(i)
                End Select
            End If
        Next
        Return info
    End Function

    ''' <summary>
    ''' Uses the same name-driven mapping for debtor accounts. account_type 1 gives IsMain True and
    ''' 0 gives False, the only two types the query admits.
    ''' </summary>
    Private Shared Function CreateMassPaymentAccountInfo(reader As IDataReader) As MassPaymentAccountInfo
        Dim info As New MassPaymentAccountInfo()
        For i As Integer = 0 To reader.FieldCount - 1
            If Not reader.IsDBNull(i) Then
                Select Case reader.GetName(i)
                    Case "bankname"
                        info.BankName = reader.GetString(i)
                    Case "debtor_account_id"
                        info.Id = reader.GetGuid(i)
                    Case "account_number"
                        info.AccountNumber = reader.GetString(i)
                    Case "account_type"
                        info.IsMain = (reader.GetInt32(i) = 1)
                End Select
            End If
        Next
        Return info
    End Function

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' The two queries are independent. A failed query contributes an empty or partial list instead
    ''' of aborting the whole model.
    ''' </summary>
    Public Shared Function BuildAccountModel(managerProcedureId As Guid, debtorId As Guid) As MassPaymentAccountModel
        Dim accounts = New MassPaymentAccountModel
        ' Descending on a Boolean puts known group types first and None (undefined) last. Known groups are
        ' then ordered by type value, then by name.
        accounts.AccountGroups = LoadAccountGroups(managerProcedureId, DB.g_Connection).OrderByDescending(Function(grp) grp.GroupType <> MassPaymentAccountGroupInfo.MassPaymentAccountGroupType.None).ThenBy(Function(grp) grp.GroupType).ThenBy(Function(grp) grp.Name).ToList()
        accounts.Accounts = LoadAccounts(debtorId, DB.g_Connection).ToList
        Return accounts
    End Function

    Public Shared Function LoadAccountGroups(managerProcedureId As Guid, cn As IDbConnection) As IEnumerable(Of MassPaymentAccountGroupInfo)
        ' Declared outside the Try so the catch path can still return the rows added before the
        ' failure.
        Dim res As New List(Of MassPaymentAccountGroupInfo)()
        Try
            Using cmd As IDbCommand = cn.CreateCommand()
                cmd.CommandText = GetManagerAccountsSqlText()
                cmd.AddParameterWithValue("@manproc_id", managerProcedureId, DbType.Guid)
                Using reader As IDataReader = cmd.ExecuteReader()
                    While reader.Read
                        res.Add(Create(reader))
                    End While
                End Using
                Return res
            End Using
        Catch ex As Exception
            Dim message As String = "Произошла ошибка при получении учётных групп."
            log.Error(message, ex)
        End Try
        ' Reached only after an exception. res may hold the groups read before it.
        Return res
    End Function

    ''' <summary>
    ''' Works the same way as LoadAccountGroups, for the debtor's accounts, with the same error
    ''' handling.
    ''' </summary>
    Public Shared Function LoadAccounts(debtorId As Guid, cn As IDbConnection) As IEnumerable(Of MassPaymentAccountInfo)
        Dim res As New List(Of MassPaymentAccountInfo)()
        Try
            Using cmd As IDbCommand = cn.CreateCommand()
                cmd.CommandText = GetSql()
                cmd.AddParameterWithValue("@debtor_id", debtorId, DbType.Guid)
                Using reader As IDataReader = cmd.ExecuteReader()
                    While reader.Read
                        res.Add(CreateMassPaymentAccountInfo(reader))
                    End While
                End Using
                Return res
            End Using
        Catch ex As Exception
            Dim message As String = "Произошла ошибка при получении списка счетов."
            log.Error(message, ex)
        End Try
        Return res
    End Function

    ''' <summary>
    ''' Returns the account entered in the form as JSON for a MassPaymentAccountInfo. It returns an
    ''' empty string if the dialog ends without OK or the account id is empty or not a GUID.
    ''' </summary>
    Public Shared Function ShowDebtorAccountDialog(managerProcedureId As Guid, debtorId As Guid, isMain As Boolean) As String
        ' The existing accounts are passed to the form and also supply the table from which the
        ' blank row is created.
        Dim deptorAccounts = OBVEVO.Data.BO.DeptorAccountBO.GetByDeptorId(debtorId)
        Dim bridge As New ManagerProcedureForms.DebtorAccountBridge
        Dim str = String.Empty

        Using deptorAccountForm As New FormDebtorAccount(CreditorClaims.LicenseManager2.CurrentLicense.license_id, CreditorClaims.WorkspaceState.MaxSupportDate, bridge, deptorAccounts, managerProcedureId, debtorId, CreditorClaims.WorkspaceState.CurrentUser.Id, False, False, False)
            deptorAccountForm.FormSettings = New FormDebtorAccount.FormFormDebtorAccountSetting(FormDebtorAccount.FormSettingFlag.IsBlockPurpiseSelectionAll)
            Dim newAccount As DeptorAccountDS.DeptorAccountRow = deptorAccounts.DeptorAccount.NewRow()
            ' Presets the account type: 1 for main, 0 otherwise. This is the same coding that
            ' LoadAccounts reads back as IsMain.
            newAccount.account_type = If(isMain, 1, 0)
            deptorAccountForm.DebtorBankAccount = GARTARO.Data.CS.Debtor.Model.DebtorAccountHelper.GetDebtorBankAccount(newAccount)
            If deptorAccountForm.ShowDialog = DialogResult.OK Then

                ' The form's DebtorBankAccount is read after the dialog closes with OK, so it
                ' holds what the user entered, not the preset row.
                Dim result = MassPaymentAccounts.ToMassPaymentAccount(deptorAccountForm.DebtorBankAccount)
                If result IsNot Nothing Then
                    str = JsonConvert.SerializeObject(result)
                End If

            End If
        End Using
        Return str
    End Function

    ''' <summary>
    '''Преобразовывает счет в объект
    ''' </summary>
    Public Shared Function ToMassPaymentAccount(bankAccount As DebtorBankAccount) As MassPaymentAccountInfo
        ' Returns Nothing for an empty id or one that Guid.TryParse rejects. The dialog caller
        ' then returns an empty string.
        If String.IsNullOrEmpty(bankAccount.DebtorBankAccountId) Then
            Return Nothing
        End If
        Dim accountId As Guid
        If Guid.TryParse(bankAccount.DebtorBankAccountId, accountId) = False Then
            Return Nothing
        End If

        ' BankAccountPurpose 1 maps to IsMain, the same code that account_type uses in the query.
        Return New MassPaymentAccountInfo() With {
            .Id = accountId,
            .IsMain = (bankAccount.BankAccountPurpose = 1),
            .AccountNumber = bankAccount.BankAccountNumber,
            .BankName = bankAccount.BankName}

    End Function

#End Region

End Class
End Namespace
