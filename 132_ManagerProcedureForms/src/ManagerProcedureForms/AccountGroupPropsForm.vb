' Hosts an HTML page in a WebBrowser control and acts as that page's script object, so the page
' runs this dialog through OkForm, CloseForm, GetAccountInfoData and CreateDebtorBankAccount. The
' page reads back any previously accepted AccountGroupInfo as JSON. On confirmation it sends new
' JSON, which OkForm stores before closing with OK. CreateDebtorBankAccount opens a nested
' debtor-account dialog seeded as a pledge account and returns the edited account as JSON. When
' the form is first shown it reports procedure-type analytics and a datamart statistic.
Imports GARTARO.Data.CS.Debtor.Forms
Imports GARTARO.Data.CS
Imports GARTARO.Data.CS.Debtor.Model
Imports GARTARO.Domain.Debtor.BankAccount
Imports OBVEVO.UIBase
Imports OBVEVO.Data
Imports OBVEVO.Data.DBCommon
Imports OBVEVO.Analytics
Imports GARTARO.Domain.Interfaces
Imports GARTARO.Domain.Accounts
Imports Microsoft.Win32
Imports System.Runtime.InteropServices
Imports OBVEVO.WebForms.Interfaces.BrowsersExternal.Account
Imports Newtonsoft.Json

Namespace ManagerProcedureForms
''' <summary>
''' Needed so the WebBrowser can expose this instance to page script through ObjectForScripting,
''' which rejects classes that are not COM-visible.
''' </summary>
<ComVisible(True)>
Public Class AccountGroupPropsForm
    Implements IAccountGroupProps

    Private ReadOnly _sonDoc As String
    Private ReadOnly _deptorAccountDS As DeptorAccountDS
    Private ReadOnly _managerProcId As Guid
    Private ReadOnly _creditorClaimDate As Date

    Public Sub New(sonDoc As String, creditorClaimDate As Date, deptorAccountDS As DeptorAccountDS, managerProcId As Guid)
        InitializeComponent()

        _sonDoc = sonDoc
        _creditorClaimDate = creditorClaimDate
        _deptorAccountDS = deptorAccountDS
        _managerProcId = managerProcId

        ' The script object is assigned before navigating so the page can call back into the form
        ' as soon as it loads.
        Me.WebBrowser1.ObjectForScripting = Me
        Me.WebBrowser1.Navigate(OBVEVO.WebForms.Helpers.PathHelper.AccountPropsIndex)
    End Sub
    Public Property AccountGroupInfo As AccountGroupInfo

    Public Sub OkForm(accountGroupInfoJson As String) Implements IAccountGroupProps.OkForm
        ' The JSON is stored before DialogResult is set, because setting DialogResult closes a
        ' modally shown form and the caller then reads AccountGroupInfo.
        Me.AccountGroupInfo = JsonConvert.DeserializeObject(Of AccountGroupInfo)(accountGroupInfoJson)
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub
    Public Sub CloseForm() Implements IAccountGroupProps.CloseForm
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Public Function GetAccountInfoData() As String Implements IAccountGroupProps.GetAccountInfoData
        ' An empty string rather than JSON tells the page that nothing has been accepted yet.
        If AccountGroupInfo Is Nothing Then Return ""

        Return JsonConvert.SerializeObject(AccountGroupInfo)
    End Function
    Public Function CreateDebtorBankAccount() As String Implements IAccountGroupProps.CreateDebtorBankAccount

        Dim bridge As New DebtorAccountBridge
        Dim mprocId = CType(AMABaseController.Instance, MainController).AMAState.ManProcId
        Dim theDeptorAccountForm = New GARTARO.Data.CS.Debtor.Forms.FormDebtorAccount(_sonDoc, _creditorClaimDate, bridge, _deptorAccountDS, mprocId, _managerProcId, WorkspaceState.CurrentUser.Id, False, False, False)
        ' NewRow only builds a detached row that serves as a template; the row is not added to the
        ' DeptorAccount table here.
        Dim newRow = CType(_deptorAccountDS.DeptorAccount.NewRow(), DeptorAccountDS.DeptorAccountRow)
        newRow.account_type = AccountTypeEnum.Pledge
        theDeptorAccountForm.DebtorBankAccount = DebtorAccountHelper.GetDebtorBankAccount(newRow)
        If theDeptorAccountForm.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Dim account = theDeptorAccountForm.DebtorBankAccount
            ' The result is returned only if the purpose is still the pledge account (3);
            ' cancelling or changing it yields an empty string.
            If account.BankAccountPurpose = AccountTypeEnum.Pledge Then
                ' The returned account gets reset balances: the remainder is cleared, the starting
                ' balance is comma-decimal text and the balance date is today in day.month.year
                ' form.
                account.Remainder = String.Empty
                account.StartingBalance = "0,00"
                account.BalanceOnDate = DateTime.Now.ToString("dd.MM.yyyy")
                Return JsonConvert.SerializeObject(account)
            End If
        End If

        Return String.Empty
    End Function

    Private Sub FormDebtorAccounts_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        SendProcedureTypeAnalytics()
        CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.syntLoadComponent, Nothing)
    End Sub

    Public Sub SendProcedureTypeAnalytics()
        Dim PMT = DBCommon.GetProcedureType(CType(AMABaseController.Instance, MainController).AMAState.ProcedureID, Nothing)

        Dim param As String = String.Empty
        ' The original and New variants of a procedure share one code; any other type leaves param
        ' empty, and the event is still sent with that empty label.
        Select Case PMT
            Case ManagerProcedureType.Observation, ManagerProcedureType.ObservationNew
                param = "Н"
            Case ManagerProcedureType.CompetitiveProceedings, ManagerProcedureType.CompetitiveProceedingsNew
                param = "КП"

            Case ManagerProcedureType.ExternalManagement, ManagerProcedureType.ExternalManagementNew
                param = "ВУ"
            Case ManagerProcedureType.AbsentDebtor, ManagerProcedureType.AbsentDebtorNew
                param = "ОД"
            Case ManagerProcedureType.DebtRestructuring
                param = "РД"
            Case ManagerProcedureType.PropertyRealization
                param = "РИ"
        End Select

        GoogleAnalytics.Instance().SendAction("Учетная группа", "Учетная группа Залоговый", param)

    End Sub

End Class
End Namespace
