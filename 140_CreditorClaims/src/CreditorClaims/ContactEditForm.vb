' Defines the data-entry window for a contact record. It declares the tab pages, name, address,
' bank, passport and analytics controls, along with the state fields that the class's members
' share. The constructor first builds the control layout. Next, only when g_IsEnterprise is set,
' it looks up the project group for the current AMAState.ManProcId. Finally it reports the screen
' to Google Analytics under the window's title. Dispose releases the component container and then
' hands off to the base form.
Imports OBVEVO.Data
Imports OBVEVO.Data.CS
Imports OBVEVO.Data.BO
Imports OBVEVO.Data.Operations
Imports OBVEVO.Data.DBCommon
Imports OBVEVO.Common
Imports OBVEVO.Common.CS
Imports OBVEVO.Analytics
Imports OBVEVO.UIBase
Imports GARTARO.Domain
Imports GARTARO.Data.CS.UserPermission
Imports System.ComponentModel
Imports log4net

Namespace CreditorClaims
Partial Public Class ContactEditForm
    Inherits System.Windows.Forms.Form

    'Является обязательной для конструктора форм Windows Forms
    Private _components As System.ComponentModel.IContainer

#Region " Controls "
    ''' <summary>
    ''' Every control is declared Friend WithEvents, so Handles clauses in the class can bind to its
    ''' events and code elsewhere in the assembly can reach it. Assigning a new instance to one of
    ''' these fields moves the event hookup to that new instance.
    ''' </summary>
    Friend WithEvents tabProps As System.Windows.Forms.TabControl
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents tipValidation As System.Windows.Forms.ToolTip
    Friend WithEvents cmbTypes As System.Windows.Forms.ComboBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents tbMiddleName As System.Windows.Forms.TextBox
    Friend WithEvents lblMName As System.Windows.Forms.Label
    Friend WithEvents tbFirstName As System.Windows.Forms.TextBox
    Friend WithEvents lblFName As System.Windows.Forms.Label
    Friend WithEvents _lastNameBox As System.Windows.Forms.TextBox
    Friend WithEvents _lastNameLabel As System.Windows.Forms.Label
    Friend WithEvents _shortNameBox As System.Windows.Forms.TextBox
    Friend WithEvents _shortNameLabel As System.Windows.Forms.Label
    Friend WithEvents _fullNameBox As System.Windows.Forms.TextBox
    Friend WithEvents _fullNameLabel As System.Windows.Forms.Label
    Friend WithEvents _generalTab As System.Windows.Forms.TabPage
    Friend WithEvents _femaleRadio As System.Windows.Forms.RadioButton
    Friend WithEvents _maleRadio As System.Windows.Forms.RadioButton
    Friend WithEvents _printButton As System.Windows.Forms.Button
    Friend WithEvents _buttonImageList As System.Windows.Forms.ImageList
    Friend WithEvents _memoTab As System.Windows.Forms.TabPage
    Friend WithEvents _descriptionBox As System.Windows.Forms.TextBox
    Friend WithEvents _contactInfoTab As System.Windows.Forms.TabPage
    Friend WithEvents _bankAccountBox As System.Windows.Forms.TextBox
    Friend WithEvents _bankCorrAccountBox As System.Windows.Forms.TextBox
    Friend WithEvents _bankBikBox As System.Windows.Forms.TextBox
    Friend WithEvents _contactKppLabel As System.Windows.Forms.Label
    Friend WithEvents _innBox As System.Windows.Forms.TextBox
    Friend WithEvents _kppBox As System.Windows.Forms.TextBox
    Friend WithEvents _accreditedCheck As System.Windows.Forms.CheckBox
    Friend WithEvents _ogrnBox As System.Windows.Forms.TextBox
    Friend WithEvents _ogrnLabel As System.Windows.Forms.Label
    Friend WithEvents _debtorBindingList As DebtorBindingList
    Friend WithEvents _linkCurrentDebtorCheck As System.Windows.Forms.CheckBox
    Friend WithEvents _debtorsContextMenu As System.Windows.Forms.ContextMenu
    Friend WithEvents _bankLicenseBox As System.Windows.Forms.TextBox
    Friend WithEvents _bankBranchBox As System.Windows.Forms.TextBox
    Friend WithEvents _bankRequisitesBox As System.Windows.Forms.TextBox
    Friend WithEvents _bankStructuredRadio As System.Windows.Forms.RadioButton
    Friend WithEvents _bankNotStructuredRadio As System.Windows.Forms.RadioButton
    Friend WithEvents _bankLink As System.Windows.Forms.LinkLabel
    Friend WithEvents _bankSearchPicker As OBVEVO.UIBase.UCObjectPicker
    Friend WithEvents _postAddressGroup As System.Windows.Forms.GroupBox
    Friend WithEvents _copyCheck As System.Windows.Forms.CheckBox
    Friend WithEvents _regAddressGroup As System.Windows.Forms.GroupBox
    Friend WithEvents _fillButton As System.Windows.Forms.Button
    Friend WithEvents _directorBox As System.Windows.Forms.TextBox
    Friend WithEvents _passportGroup As System.Windows.Forms.GroupBox
    Friend WithEvents _passportCombo As System.Windows.Forms.ComboBox
    Friend WithEvents _passportGivenBox As System.Windows.Forms.TextBox
    Friend WithEvents _passportNumberBox As System.Windows.Forms.TextBox
    Friend WithEvents _passportSeriesBox As System.Windows.Forms.TextBox
    Friend WithEvents _bankInfoTab As System.Windows.Forms.TabPage
    Friend WithEvents _createAnalyticsButton As System.Windows.Forms.Button
    Friend WithEvents _analyticsTab As System.Windows.Forms.TabPage
    Friend WithEvents _copyFullRegAddressLink As System.Windows.Forms.LinkLabel
    Friend WithEvents _copyFullPostAddressLink As System.Windows.Forms.LinkLabel
    Friend WithEvents _kodTextBox As System.Windows.Forms.TextBox
    Friend WithEvents _kodLabel As System.Windows.Forms.Label
    Friend WithEvents _bikTextBox As System.Windows.Forms.TextBox
    Friend WithEvents _bikLabel As System.Windows.Forms.Label
    Friend WithEvents _extractButton As System.Windows.Forms.Button
    ''' <summary>
    ''' One declaration line covers several controls, and WithEvents applies to each name listed on
    ''' it.
    ''' </summary>
    Friend WithEvents _address2Label, _city2Label, _region2Label, _postIndex2Label As Label
    Friend WithEvents _address2TextBox, _city2TextBox As TextBox
    Friend WithEvents _region2ComboBox As ComboBox
    Friend WithEvents _postIndex2TextBox As TextBox
    Friend WithEvents _addressLabel, _cityLabel, _regionLabel, _postIndexLabel As Label
    Friend WithEvents _addressTextBox, _cityTextBox As TextBox
    Friend WithEvents _regionComboBox As ComboBox
    Friend WithEvents _postIndexTextBox As TextBox
    Friend WithEvents _countryLabel As Label
    Friend WithEvents _countryTextBox As TextBox
    Friend WithEvents _country2Label As Label
    Friend WithEvents _country2TextBox As TextBox
    Friend WithEvents _contactInfoLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents _regAddressLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents _postAddressLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents _contactNumberLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents _emailTextBox As TextBox
    Friend WithEvents _emailLabel As Label
    Friend WithEvents _phoneNumberTextBox, _mobileTextBox As TextBox
    Friend WithEvents _phoneNumberLabel, _mobileLabel As Label
    Friend WithEvents _faxTextBox As TextBox
    Friend WithEvents _faxLabel As Label
    Friend WithEvents _phoneCodeTextBox As TextBox
    Friend WithEvents _phoneCodeLabel As Label
    Friend WithEvents _bankInfoLayout As TableLayoutPanel
    Friend WithEvents _bankStructuredLayout As TableLayoutPanel
    Friend WithEvents _bankLabel As Label
    Friend WithEvents _bankBranchNameLabel As Label
    Friend WithEvents _bankCorrespondentLabel As Label
    Friend WithEvents _bankBikLabel As Label
    Friend WithEvents _bankAccountLabel As Label
    Friend WithEvents _bankLicenseAccountLabel As Label
    Friend WithEvents _propsGeneralLayout As TableLayoutPanel
    Friend WithEvents _propsSecondaryPanel As TableLayoutPanel
    Friend WithEvents _personalInfoLayout As TableLayoutPanel
    Friend WithEvents _companyInfoLayout As TableLayoutPanel
    Friend WithEvents _directorLabel As Label
    Friend WithEvents _generalInfoLayout As TableLayoutPanel
    Friend WithEvents _sexLabel As Label
    Friend WithEvents _propsTertiaryPanel As TableLayoutPanel
    Friend WithEvents _analyticsQueriesList As OBVEVO.UIBase.BaseXceedListControl
#End Region

#Region " Data "
    ''' <summary>
    ''' Per-instance logger named after ContactEditForm, so messages written from the constructor
    ''' are grouped under that type.
    ''' </summary>
    Private ReadOnly _log As ILog = log4net.LogManager.GetLogger(GetType(ContactEditForm))

    Protected ContactId As Guid = Guid.Empty
    Protected ContactData As ContactDS
    ''' <summary>
    ''' Untyped ArrayList, so items come back as Object and need a cast before use.
    ''' </summary>
    Protected _contactList As New ArrayList
    Protected _contactType As ContactType = ContactType.Person

    Protected CloneBindings As Boolean = False
    ''' <summary>
    ''' The initializer runs when the form is created, after MyBase.New() and before BuildLayout. It
    ''' captures the debtor selected at that moment, and a later change in the navigator's state
    ''' does not update it.
    ''' </summary>
    Protected DebtorId As Guid = SectionNavigator.Instance.Controller.AMAState.DebtorID

    Private _debtorDataSet As DeptorDS

    Private AccountCategory As New AccountCategoryCash

    Private ManProcessId As Guid = Guid.Empty

    Private IsExistingContact As Boolean = False
    Private _isBusy As Boolean = False

    ''' <summary>
    ''' Being ReadOnly, this field can be set only in the constructor. It stays Nothing when
    ''' g_IsEnterprise is False or when the lookup throws, so any reader must allow for Nothing.
    ''' </summary>
    Private ReadOnly _projectGroup As ProjectGroup

    Private _hasAccess As Boolean
    Private _isInitialized As Boolean
#End Region

    Public Sub New()
        MyBase.New()

        ' Runs first so the controls exist before the rest of the constructor touches the form,
        ' including the title read at the end.
        BuildLayout()

        ' A failed lookup is logged with the full exception and then swallowed, so the form still
        ' opens with _projectGroup left as Nothing.
        Try
            If g_IsEnterprise Then
                ' Reads AMAState.ManProcId rather than the ManProcId field, which still holds
                ' Guid.Empty at this point.
                _projectGroup = ProjectGroupController.Instance.GetByManProcId(AMAState.ManProcId)
            End If
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
        End Try

        ' Sends Me.Text as the screen name, so analytics records the title as it stands after
        ' BuildLayout. Moving this call above BuildLayout would send whatever title the form had
        ' before layout.
        GoogleAnalytics.Instance().SendScreen(Me.Text)
    End Sub

    'Форма переопределяет dispose для очистки списка компонентов.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The container may never have been created, so it is checked before disposal, and managed
        ' components are released only when disposing is True. The base Dispose runs in every
        ' case.
        If disposing AndAlso _components IsNot Nothing Then
            _components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
End Class
End Namespace
