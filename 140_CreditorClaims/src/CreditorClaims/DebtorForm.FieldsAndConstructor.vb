' Holds the debtor form's state fields and its constructor, which wires up the designer controls.
' Identifier fields start as Guid.Empty and are filled elsewhere. The payments bridge gets the
' form and a callback to OnSaveRequested, so it can ask the form to save.
Imports GARTARO.Data
Imports System.IO.Path
Imports GARTARO.Data.DebtorLogEvent
Imports OBVEVO.UIBase
Imports AMA.WebForms
Imports AMA.ManagerTask
Imports OBVEVO.Domain
Imports OBVEVO.Reports
Imports OBVEVO.Common
Imports OBVEVO.Analytics
Imports OBVEVO.WebForms.Interfaces.BrowsersExternal.Debtors
Imports OBVEVO.WebForms.Models.BrowsersExternal.Debtors
Imports OBVEVO.MonitoringProcedures.MainServices
Imports OBVEVO.UIBase.Lookup
Imports OBVEVO.Domain.Debtor
Imports OBVEVO.Domain.Debtor.ReceivingPayments
Imports log4net
Imports System.ComponentModel
Namespace CreditorClaims
Partial Public Class DebtorForm
    Inherits Form
    Implements IExternalDebtor

    Private ReadOnly _log As ILog = LogManager.GetLogger(GetType(DebtorForm))

#Region "Объявление переменных"
    Private _caseId As Guid = Guid.Empty
    Private _debtorId As Guid = Guid.Empty
    Private _managerProcedureId As Guid = Guid.Empty
    Private _debtorId2 As Guid = Guid.Empty

    Private _debtorPhysicalModel As DebtorPhysicalModelToLoad = New DebtorPhysicalModelToLoad()
    Private _flagThird As Boolean = False
    Private _paymentReceiverInfo As PaymentReceiverTabInfo = New PaymentReceiverTabInfo()

    ''' <summary>
    ''' Field initializers run before the constructor body, so the bridge receives the form before
    ''' InitializeComponent creates its controls.
    ''' </summary>
    Private _paymentsController As ReceivingPaymentsBridge = New ReceivingPaymentsBridge(Me, New System.Action(AddressOf OnSaveRequested))
#End Region

#Region "Обработчики загрузки"


    Public Sub New()
        InitializeComponent()

        ' The comparison includes the time of day: a MaxSupportDate of today at midnight already
        ' counts as inactive by mid-morning.
        lnkPreviousPassport.SupportIsActive = WorkspaceState.MaxSupportDate >= DateTime.Now
        lnkPassport.SupportIsActive = WorkspaceState.MaxSupportDate >= DateTime.Now

        lnkPreviousPassport.Token = LicenseManager2.CurrentLicense.license_id
        lnkPassport.Token = LicenseManager2.CurrentLicense.license_id

        linkIFNS.Init(New LookupSettings("Выбор ИФНС", {LFilters.ContactsTax}, TypeLookup.Lookup), True)
        ' Each bank-open request from the accounts tab reloads the view.
        AddHandler UcDebtorAccountsTab1.PreviewOpenBankRequest, AddressOf ReloadView
        ' The screen name is the form caption as it stands after InitializeComponent.
        GoogleAnalytics.Instance().SendScreen(Text)
    End Sub

    Private _flagFourth As Boolean = True
    Private _flagFifth As Boolean = False
    Private _flagSixth As Boolean = True
#End Region

End Class
End Namespace
