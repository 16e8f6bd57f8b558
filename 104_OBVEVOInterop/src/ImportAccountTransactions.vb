' Launches the Excel import wizard for income and expense transactions. Init builds the
' ImportSettings: an AccountTransactionsHome seeded with a default account, the selection panel
' and the wizard title. ShowDialog then runs the wizard form modally over the owner form. The
' default account comes from the procedure's account list, which always has at least one entry.
Imports OBVEVO.Data
Imports OBVEVO.Common.CS
Imports GALRIRIX.Economic.Objects.Import
Imports GARTARO.Domain

Namespace OBVEVO.Interop
Public Class ImportAccountTransactions
    Inherits ImportFromExcel

    Public Sub New(owner_form As Form)
        MyBase.New(owner_form)
    End Sub


    ''' <summary>
    ''' Prefers the first account in the DebtorsFounds group, matched by name against the
    ''' GetAccounts list. With no such account, or no name match, it falls back to the first listed
    ''' account. Because GetAccounts never returns an empty array, the result is never Nothing.
    ''' </summary>
    Protected Function GetDefaultAccountID(manproc_id As Guid) As GALRIRIX.Economic.Import.UIParameter
        Dim default_account As AccountDS.AccountRow = GetDefaultAccount(manproc_id)
        Dim accounts() As GALRIRIX.Economic.Import.UIParameter = GetAccounts(manproc_id)
        Dim result As GALRIRIX.Economic.Import.UIParameter
        If default_account Is Nothing Then
            result = accounts.FirstOrDefault()
        Else
            Dim u = accounts.FirstOrDefault(Function(d) d.Name = default_account.account_name)
            If u IsNot Nothing Then
                result = u
            Else
                result = accounts.FirstOrDefault()
            End If
        End If
        Return result
    End Function
    ''' <summary>
    ''' Returns the first account in the DebtorsFounds (main) group, or Nothing when there is none.
    ''' </summary>
    Private Function GetDefaultAccount(manproc_id As Guid) As AccountDS.AccountRow
        Dim ds As AccountDS = BO.AccountBO.GetAll(manproc_id, Nothing, Nothing)
        For Each row As AccountDS.AccountRow In ds.Account
            If (Not row.Isaccount_groupNull AndAlso row.account_group = AccountingGroupsEnum.DebtorsFounds) Then
                Return row
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Builds one UIParameter per account, with the name as text and account_id as Id. When the
    ''' procedure has no accounts, a single placeholder carrying only a name is returned, so callers
    ''' always get at least one entry.
    ''' </summary>
    Public Shared Function GetAccounts(manproc_id As Guid) As GALRIRIX.Economic.Import.UIParameter()
        Dim ds As AccountDS = BO.AccountBO.GetAll(manproc_id, Nothing, Nothing)
        Dim accounts() As GALRIRIX.Economic.Import.UIParameter = ds.Account.[Select](Function(row) New GALRIRIX.Economic.Import.UIParameter(row.account_name) With {.Id = row.account_id}).ToArray()
        If accounts.Count = 0 Then
            accounts = New GALRIRIX.Economic.Import.UIParameter() {New GALRIRIX.Economic.Import.UIParameter("Основной")}
        End If
        Return accounts
    End Function


    Protected Overrides Function Init() As GALRIRIX.Economic.Import.ImportSettings
        Dim import_settings As New GALRIRIX.Economic.Import.ImportSettings
        Dim default_account_id As GALRIRIX.Economic.Import.UIParameter = GetDefaultAccountID(_manproc_id)
        ' The home gets the shared connection and the chosen default, which its preview step
        ' assigns to rows that have no account.
        import_settings.Home = New AccountTransactionsHome(DB.g_Connection, _manproc_id, default_account_id)
        import_settings.SelectPanelItem = New SelectPanelItem(_manproc_id)
        import_settings.TitleWizard = "Импорт доходов/расходов"
        Return import_settings
    End Function

    Protected Overrides Function ShowDialog(import_settings As GALRIRIX.Economic.Import.ImportSettings) As DialogResult
        ' The form is disposed once the dialog closes, and its result is returned to the caller.
        Using f As New GALRIRIX.Economic.Objects.Import.AccountTransactions.WizardForm(import_settings)
            Return f.ShowDialog(_owner_form)
        End Using
    End Function

End Class
End Namespace
