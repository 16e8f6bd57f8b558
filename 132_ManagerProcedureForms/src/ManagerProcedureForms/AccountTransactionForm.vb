' Holds the state for a dialog that edits one account transaction in a bankruptcy procedure, along
' with the fixed text it shows. Most fields start with a default value, so the form can be built
' before any data is loaded. Some fields, such as the account, registry, calculator and message
' holders, are created at declaration. Others, such as _debtorAccountDataSet and
' _creditorRegistry, start as Nothing. The constructor builds the controls and then subscribes to
' two events of cmbCategory. Dispose removes those same two subscriptions before releasing the
' component container and the base form.
Imports System.Windows.Forms.Integration
Imports GARTARO.Data.CS.BankruptcyEstate
Imports log4net
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.UIBase.Lookup.FilterableLookup
Imports OBVEVO.UIBase.Lookup.ListLookup

Namespace ManagerProcedureForms
Partial Public Class AccountTransactionForm
    Inherits Form

    ''' <summary>
    ''' Container for designer-created components, released in Dispose only when disposing is True.
    ''' </summary>
    Private _components As System.ComponentModel.IContainer
    Friend WithEvents tcProps As TabControl
    Friend WithEvents btnCancel As Button
    Friend WithEvents btnOk As Button
    Friend WithEvents ttValidation As ToolTip
    Friend WithEvents lblAccountTarget As Label
    Friend WithEvents tabPropsGeneral As TabPage
    Friend WithEvents imglButton As ImageList
    Friend WithEvents lblAmount As Label
    Friend WithEvents lblAccountSource As Label
    Friend WithEvents lblAccountTargetText As Label
    Friend WithEvents lblTransactionDate As Label
    Friend WithEvents tbAmount As TextBox
    Friend WithEvents cmbAccountTarget As ComboBox
    Friend WithEvents cmbAccountSource As ComboBox

# Region "CONSTANTS"

    ''' <summary>
    ''' Template text naming the parts of a document header; it is also the starting value of
    ''' _autoBasingInfo.
    ''' </summary>
    Private Const DocumentHeaderText As String =
                "Тип_документа № Номер_документа Вид_расхода/Источник_поступления (Примечание)"

    Private Const SelectQueuePrompt As String = "выбрать очередь"
    Private Const SkipAddPrompt As String = "не добавлять"

    ''' <summary>
    ''' Three fixed ten-digit tax identifier strings kept as constants.
    ''' </summary>
    Private Const TaxIdFirst As String = "7724490000"
    Private Const TaxIdSecond As String = "7710137066"
    Private Const TaxIdThird As String = "7707120552"

# End Region

# Region "Поля"

    Private _manProcId As System.Guid
    ''' <summary>
    ''' Created at declaration, so it is never Nothing when the form opens, unlike
    ''' _debtorAccountDataSet, which starts empty.
    ''' </summary>
    Private _accountData As AccountDS = New AccountDS
    Private _accountRows As IEnumerable(Of AccountDS.AccountRow)
    Private _debtorAccountDataSet As DeptorAccountDS
    Private _debtorAccountItems As List(Of AccountEntry)
    Private _accountItems As List(Of AccountEntry)
    Private _creditorRegistry As CreditorRegistryDS
    ''' <summary>
    ''' A separate dataset created at declaration, while _creditorRegistry itself starts as Nothing.
    ''' </summary>
    Private _creditorRegistryCopy As CreditorRegistryDS = New CreditorRegistryDS
    Private _selectionList As List(Of SelectionCollateralProperty.SelectionInfo)
    Private _selectionSnapshot As List(Of SelectionCollateralProperty.SelectionInfo)
    Private _dbTransaction As IDbTransaction
    Public FormSettings As FormOptions = New FormOptions
    ''' <summary>
    ''' One logger shared by all instances, named after this form's type.
    ''' </summary>
    Private ReadOnly _log As ILog = LogManager.GetLogger(GetType(AccountTransactionForm))

    ''' <summary>
    ''' Public and set to Guid.Empty until a transaction is assigned, so Guid.Empty means no
    ''' transaction has been set yet.
    ''' </summary>
    Public TransactionId As Guid = Guid.Empty
    ''' <summary>
    '''  Текущий вариант учета.
    ''' </summary>
    ''' <remarks></remarks>
    Private _accountingType As DBCommon.AccountingTypeEnum
    Private _accountId As Guid
    Private IsCopy As Boolean
    Private _accountCategoryCash As OBVEVO.Data.BO.AccountCategoryCash
    Private IsNewRecord As Boolean

    Private _accountSourceText As String = String.Empty
    Private _accountTargetText As String = String.Empty
    Private _amountValue As Decimal = 0D
    Private _notesText As String = String.Empty
    Private _categoryName As String
    Public BankCardAccounts As AccountDS = New AccountDS
    Private _contactId As Guid
    Private _debitorName As String = String.Empty
    Private _payerInn As String = String.Empty
    Private _curClaimId As Guid = Guid.Empty
    Private _claimQueue As Integer
    Private _claimLineNumber As Integer = 0
    Private IsDocumentTypeRequired As Boolean = False
    Private _isDebtorDebtUpdated As Boolean = False

    ''' <summary>
    ''' Labels for a five-level payment priority scale, from first to fifth queue.
    ''' </summary>
    Private FirstQueueLongLabel As String = "в 1-ю очередь (судебные расходы; вознаграждение АУ; иные обязательные расходы на процедуру)"
    Private SecondQueueLabel As String = "в 2-ю очередь (заработная плата)"
    Private ThirdQueueLabel As String = "в 3-ю очередь (оплата деятельности лиц, привлеченных АУ)"
    Private FourthQueueLabel As String = "в 4-ю очередь (эксплуатационные платежи)"
    Private FifthQueueLabel As String = "в 5-ю очередь (иные платежи)"

    ''' <summary>
    ''' Labels for a second, four-level scale: its first level adds alimony, its third covers
    ''' housing and utilities, and its fourth covers other payments.
    ''' </summary>
    Private FirstQueueAlimonyLabel As String = "в 1-ю очередь (алименты; судебные расходы; вознаграждение АУ; иные обязательные расходы на процедуру)"
    Private SecondQueueWageLabel As String = "в 2-ю очередь (заработная плата)"
    Private ThirdQueueHousingLabel As String = "в 3-ю очередь (плата за жилое помещение и коммунальные услуги)"
    Private FourthQueueOtherLabel As String = "в 4-ю очередь (иные платежи)"

    ''' <summary>
    ''' Parenthesised note forms of the five-level labels, worded "N очередь, это: …".
    ''' </summary>
    Private FirstQueueNoteText As String = "(1 очередь, это: судебные расходы; вознаграждение АУ; иные обязательные расходы на процедуру)"
    Private SecondQueueNoteText As String = "(2 очередь, это: заработная плата)"
    Private ThirdQueueNoteText As String = "(3 очередь, это: оплата деятельности лиц, привлеченных АУ)"
    Private FourthQueueNoteText As String = "(4 очередь, это: эксплуатационные платежи)"
    Private FifthQueueNoteText As String = "(5 очередь, это: иные платежи)"

    ''' <summary>
    ''' Note forms of the four-level labels, matching the second label set line by line.
    ''' </summary>
    Private FirstQueueAlimonyNoteText As String = "(1 очередь, это: алименты; судебные расходы; вознаграждение АУ; иные обязательные расходы на процедуру)"
    Private SecondQueueWageNoteText As String = "(2 очередь, это: заработная плата)"
    Private ThirdQueueHousingNoteText As String = "(3 очередь, это: плата за жилое помещение и коммунальные услуги)"
    Private FourthQueueOtherNoteText As String = "(4 очередь, это: иные платежи)"

    ''' <summary>
    ''' Default index values: claims 5, linked 6 and bank fee 0, while _priorityOne to _priorityFour
    ''' hold the plain numbers 1 to 4.
    ''' </summary>
    Private _claimsQueueIndex As Integer = 5
    Private _linkedQueueIndex As Integer = 6
    Private _bankFeeQueueIndex As Integer = 0
    Private _priorityOne As Integer = 1
    Private _priorityTwo As Integer = 2
    Private _priorityThree As Integer = 3
    Private _priorityFour As Integer = 4
    ''' <summary>
    ''' The two default indexes differ by one: 4 for the physical-person case and 5 otherwise.
    ''' </summary>
    Private _physicalDefaultQueueIndex As Integer = 4
    Private _defaultQueueIndex As Integer = 5

    ''' <summary>
    ''' At class level, Dim declares Private fields, exactly like the Private members above; every
    ''' flag except _isAutoEnabled starts False.
    ''' </summary>
    Dim _isBasingPrefilled As Boolean = False
    Dim _isClaimRequired As Boolean = False
    Dim _isClaimCancelMode As Boolean = False
    Dim _isClaimHidden As Boolean = False
    Dim AllowMultipleEntries As Boolean = False
    Dim IsLinkedToProcedure As Boolean = False
    Dim _hasChanges As Boolean = False
    Dim _isExtendedLabels As Boolean = False
    Dim _amountSelectPending As Boolean = False
    Dim _isAutoEnabled As Boolean = True
    Dim _isOptionJ As Boolean = False
    Dim _isOptionK As Boolean = False
    Dim _categoryChanged As Boolean = False
    Dim _claimStatusChanged As Boolean = False
    Dim _hasNonZeroGroupFlag As Boolean = False
    Dim _groupZeroFlagA As Boolean = False
    Dim _groupZeroFlagB As Boolean = False
    Dim _groupZeroFlagC As Boolean = False

    ''' <summary>
    ''' Created empty at declaration, so code can add messages without first checking for Nothing.
    ''' </summary>
    Private _warningMessages As List(Of String) = New List(Of String)
    Private _claimNumberText As String = String.Empty
    Private _claimTypeText As String = String.Empty
    ''' <summary>
    ''' Starts from the header template and is not empty until it is replaced.
    ''' </summary>
    Private _autoBasingInfo As String = DocumentHeaderText
    Private _claimNameText As String = String.Empty

    ''' <summary>
    ''' Created together with the form, so each dialog instance has its own calculator.
    ''' </summary>
    Private _amountCalculator As LivingWageBridge = New LivingWageBridge

    Private ReadOnly _projectGroup As GARTARO.Domain.ProjectGroup
    Private _photoService As OBVEVO.FM.PhotoBO
    Private _attachedFile As GARTARO.Data.CS.AttachedFile.AttachedFile
    Private _claimAmount As Decimal = 0D
    Private _isFileAttached As Boolean = False
    Private HasBankCard As Boolean = False
    Private SourceDocumentId As Guid = Guid.Empty
    Private _managerProcedureRow As ManagerProcedureDS.ManagerProcedureRow

# End Region

    ''' <summary>
    ''' InitializeComponent must run first, because it creates cmbCategory; calling AddHandler on a
    ''' control that is still Nothing would throw. Text edits in the category box go to
    ''' OnAccountTypeChanged, and create-item clicks go to AddNewAccountingCategory.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        AddHandler cmbCategory.TextChanged, AddressOf OnAccountTypeChanged
        AddHandler cmbCategory.CreateItemClicked, AddressOf AddNewAccountingCategory
    End Sub

    ''' <summary>
    ''' When disposing is True, this undoes the two constructor subscriptions and releases the
    ''' designer container. MyBase.Dispose runs in both cases.
    ''' </summary>
    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing Then
            ' Guards against a control that was never created, for example when
            ' InitializeComponent failed before cmbCategory was built.
            If cmbCategory IsNot Nothing Then
                RemoveHandler cmbCategory.TextChanged, AddressOf OnAccountTypeChanged
                RemoveHandler cmbCategory.CreateItemClicked, AddressOf AddNewAccountingCategory
            End If
            If _components IsNot Nothing Then
                _components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

End Class
End Namespace
