' Hosts an HTML page in a WebBrowser control and serves as the script object that page calls back
' into, so the page drives the dialog. The page reads any existing group data through
' GetAccountInfoData, can open a nested debtor account dialog through CreateDebtorBankAccount, and
' ends the dialog with OkForm or CloseForm. OkForm stores the deserialized group in
' AccountGroupInfo for the caller to read after the dialog returns OK. When the form is first
' shown, it reports usage to analytics and to the datamart.
Imports Newtonsoft.Json
Imports OBVEVO.Analytics
Imports OBVEVO.Data
Imports OBVEVO.UIBase
Imports OBVEVO.WebForms.Helpers
Imports OBVEVO.WebForms.Interfaces.BrowsersExternal.Account
Imports GARTARO.Data.CS.Debtor.Forms
Imports GARTARO.Data.CS.Debtor.Model
Imports Interop.Datamart

Namespace CreditorClaims
''' <summary>
''' ComVisible lets the browser control expose this instance to page script through
''' ObjectForScripting.
''' </summary>
<System.Runtime.InteropServices.ComVisible(True)>
Public Class AccountGroupForm
    Implements IAccountGroupProps

    Private ReadOnly _reportDate As String
    Private ReadOnly _balanceDate As Date
    Private ReadOnly _accountDataSet As DeptorAccountDS
    Private ReadOnly _contextId As Guid

    Public Sub New(ByVal reportDate As String, ByVal balanceDate As Date,
                   ByVal accountDataSet As DeptorAccountDS, contextId As Guid)
        InitializeComponent()
        _reportDate = reportDate
        _balanceDate = balanceDate
        _accountDataSet = accountDataSet
        _contextId = contextId
        ' Assigned before Navigate, so the page script can reach this instance as window.external
        ' once it loads.
        Me.WebBrowser1.ObjectForScripting = Me
        Me.WebBrowser1.Navigate(PathHelper.AccountPropsIndex)
    End Sub

    Public Property AccountGroupInfo As GARTARO.Domain.Accounts.AccountGroupInfo

    Public Sub OkForm(json As String) Implements IAccountGroupProps.OkForm
        AccountGroupInfo = JsonConvert.DeserializeObject(Of GARTARO.Domain.Accounts.AccountGroupInfo)(json)
        ' Setting DialogResult on a modal form closes it. A failed deserialization throws before
        ' this line, so the dialog stays open.
        Me.DialogResult = DialogResult.OK
    End Sub

    Public Sub CloseForm() Implements IAccountGroupProps.CloseForm
        Me.DialogResult = DialogResult.Cancel
    End Sub

    Public Function GetAccountInfoData() As String Implements IAccountGroupProps.GetAccountInfoData
        ' Returns an empty string rather than serialized null when no group has been set, such as
        ' on first display.
        If AccountGroupInfo Is Nothing Then
            Return ""
        End If

        Return JsonConvert.SerializeObject(AccountGroupInfo)
    End Function

    Public Function CreateDebtorBankAccount() As String Implements IAccountGroupProps.CreateDebtorBankAccount
        Dim bridge = New DebtorAccountBridge()
        Dim manProcId = DirectCast(AMABaseController.Instance, MainController).AMAState.ManProcId
        Using form = New FormDebtorAccount(_reportDate, _balanceDate, bridge, _accountDataSet, manProcId, _contextId, WorkspaceState.CurrentUser.Id, False, False, False)
        ' A new detached row with account_type 3 seeds the nested form. It is never added to the
        ' table here.
        Dim debtorAccount As DeptorAccountDS.DeptorAccountRow = CType(_accountDataSet.DeptorAccount.NewRow(), DeptorAccountDS.DeptorAccountRow)
        debtorAccount.account_type = 3L
        form.DebtorBankAccount = DebtorAccountHelper.GetDebtorBankAccount(debtorAccount)
        If form.ShowDialog() = DialogResult.OK Then
            Dim bankAccount = form.DebtorBankAccount
            ' The page gets the account only when its purpose is 3. In that case the remainder is
            ' cleared, the starting balance becomes "0,00", and the balance date becomes today in
            ' dd.MM.yyyy.
            If CDbl(bankAccount.BankAccountPurpose) = 3 Then
                bankAccount.Remainder = String.Empty
                bankAccount.StartingBalance = "0,00"
                bankAccount.BalanceOnDate = Date.Now.ToString("dd.MM.yyyy")

                Return JsonConvert.SerializeObject(bankAccount)
            Else
                Return String.Empty
            End If

        End If
        End Using

        ' Reached when the nested dialog is cancelled. The Using block has already disposed the
        ' form.
        Return String.Empty
    End Function

    Private Sub AccountGroupForm_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        SendProcedureAnalytics()
        DirectCast(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.CreateAccountGroup, Nothing)
    End Sub

    Public Sub SendProcedureAnalytics()
        Dim procedureType = DBCommon.GetProcedureType(DirectCast(AMABaseController.Instance, MainController).AMAState.ProcedureID, Nothing)
        Dim procedureCode = String.Empty

        ' Procedure types not listed leave the code empty, and the action is still sent with it.
        Select Case procedureType
            Case DBCommon.ManagerProcedureType.Observation, DBCommon.ManagerProcedureType.ObservationNew
                procedureCode = "Н"
            Case DBCommon.ManagerProcedureType.CompetitiveProceedings, DBCommon.ManagerProcedureType.CompetitiveProceedingsNew
                procedureCode = "КП"
            Case DBCommon.ManagerProcedureType.ExternalManagement, DBCommon.ManagerProcedureType.ExternalManagementNew
                procedureCode = "ВУ"
            Case DBCommon.ManagerProcedureType.AbsentDebtor, DBCommon.ManagerProcedureType.AbsentDebtorNew
                procedureCode = "ОД"
            Case DBCommon.ManagerProcedureType.DebtRestructuring
                procedureCode = "РД"
            Case DBCommon.ManagerProcedureType.PropertyRealization
                procedureCode = "РИ"
        End Select

        GoogleAnalytics.Instance().SendAction("Учетная группа", "Учетная группа Залоговый", procedureCode)
    End Sub
End Class
End Namespace
