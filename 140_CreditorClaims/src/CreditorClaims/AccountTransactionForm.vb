' Declares the state of a Windows Forms dialog for entering or editing an account transaction: its
' controls, fixed and caption texts, loaded data sets, claim lists and flags that track edits. The
' constructor builds the controls through InitializeComponent and only afterwards subscribes two
' events of the category combo. Dispose unsubscribes those same two handlers, releases the
' component container and then always calls the base form's Dispose. Controls are declared Friend
' WithEvents, so handlers declared with Handles clauses can bind to them. The private fields are
' state shared across the partial class.
Namespace CreditorClaims
Partial Public Class AccountTransactionForm
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private _components As System.ComponentModel.IContainer

    Friend WithEvents tcProps As System.Windows.Forms.TabControl
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOk As System.Windows.Forms.Button
    ''' <summary>
    ''' ttValidation, currentClaimTips and helpTips are three separate ToolTip components, so a tip
    ''' set on one of them does not replace a tip set on another.
    ''' </summary>
    Friend WithEvents ttValidation As System.Windows.Forms.ToolTip
    Friend WithEvents lblAccountTarget As System.Windows.Forms.Label
    Friend WithEvents tabPropsGeneral As System.Windows.Forms.TabPage
    Friend WithEvents imglButton As System.Windows.Forms.ImageList
    Friend WithEvents lblAmount As System.Windows.Forms.Label
    Friend WithEvents lblAccountSource As System.Windows.Forms.Label
    Friend WithEvents lblAccountTargetText As System.Windows.Forms.Label
    Friend WithEvents lblTransactionDate As System.Windows.Forms.Label
    Friend WithEvents tbAmount As System.Windows.Forms.TextBox
    Friend WithEvents cmbAccountTarget As System.Windows.Forms.ComboBox
    Friend WithEvents cmbAccountSource As System.Windows.Forms.ComboBox
    Friend WithEvents notesBox As System.Windows.Forms.TextBox
    Friend WithEvents subcategoryLabel As System.Windows.Forms.Label
    Friend WithEvents categoryLabel As System.Windows.Forms.Label
    Friend WithEvents debtorAccountTargetLabel As System.Windows.Forms.Label
    Friend WithEvents subcategoryBox As System.Windows.Forms.TextBox
    Friend WithEvents transactionDatePicker As OBVEVO.Common.DatePicker
    Friend WithEvents docNumLabel As System.Windows.Forms.Label
    Friend WithEvents docNumBox As System.Windows.Forms.TextBox
    Friend WithEvents docTypeLabel As System.Windows.Forms.Label
    Friend WithEvents docTypeBox As System.Windows.Forms.TextBox
    ''' <summary>
    ''' Three PointValidate fields exist (source account, target account, current claim). Each is a
    ''' separate instance, so the state of one does not touch the others.
    ''' </summary>
    Friend WithEvents accountSourceValidator As OBVEVO.Common.PointValidate
    Friend WithEvents accountTargetValidator As OBVEVO.Common.PointValidate
    Friend WithEvents debitListLookup As OBVEVO.UIBase.Lookup.ListLookup.UCListLookup
    Friend WithEvents paymentDatePicker As OBVEVO.Common.DatePicker
    Friend WithEvents paymentDateLabel As System.Windows.Forms.Label
    Friend WithEvents payerBox As System.Windows.Forms.TextBox
    Friend WithEvents paymentBasingBox As System.Windows.Forms.TextBox
    Friend WithEvents basingGroup As System.Windows.Forms.GroupBox
    Friend WithEvents payerLink As System.Windows.Forms.LinkLabel
    Friend WithEvents payerLabel As System.Windows.Forms.Label
    Friend WithEvents moreTransactionButton As System.Windows.Forms.Button
    Friend WithEvents claimsQueueCombo As System.Windows.Forms.ComboBox
    Friend WithEvents openClaimLink As System.Windows.Forms.LinkLabel
    Friend WithEvents outcomeOnProcedureCheck As System.Windows.Forms.CheckBox
    Friend WithEvents openClaimDialogCheck As System.Windows.Forms.CheckBox
    Friend WithEvents outcomeHelpLabel As System.Windows.Forms.Label
    Friend WithEvents claimsQueueNameLabel As System.Windows.Forms.Label
    Friend WithEvents isConfirmedCheck As System.Windows.Forms.CheckBox
    Friend WithEvents currentClaimValidator As OBVEVO.Common.PointValidate
    Friend WithEvents amountCalculationLink As System.Windows.Forms.LinkLabel
    Friend WithEvents currentClaimTips As System.Windows.Forms.ToolTip
    Friend WithEvents attachedFilesPage As System.Windows.Forms.TabPage
    Friend WithEvents fileListPanel As System.Windows.Forms.Panel
    Friend WithEvents controlsPanel As System.Windows.Forms.Panel
    Friend WithEvents previewPanel As System.Windows.Forms.Panel
    Friend WithEvents addLabel As System.Windows.Forms.Label
    Friend WithEvents deleteLabel As System.Windows.Forms.Label
    Friend WithEvents printFileLabel As System.Windows.Forms.Label
    Friend WithEvents openAttachFolderLabel As System.Windows.Forms.Label
    Friend WithEvents attachedFilesList As System.Windows.Forms.ListBox
    Friend WithEvents actualDataWarningLabel As System.Windows.Forms.Label
    Friend WithEvents debtorAccountTargetComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents debtorAccountSourceComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents debtorAccountSourceLabel As System.Windows.Forms.Label
    Friend WithEvents autoBasingCheck As System.Windows.Forms.CheckBox
    Friend WithEvents categoryCombo As OBVEVO.UIBase.Lookup.FilterableLookup.UCFilterableCombobox
    Friend WithEvents categoryElementHost As System.Windows.Forms.Integration.ElementHost
    Friend WithEvents paymentDateMaskBox As System.Windows.Forms.MaskedTextBox
    Friend WithEvents transactionDateMaskBox As System.Windows.Forms.MaskedTextBox
    Friend WithEvents mainLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents buttonsLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents claimInfoLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents curClaimsQueueLabel As System.Windows.Forms.Label
    Friend WithEvents notesLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents notesLabel As System.Windows.Forms.Label
    Friend WithEvents accountInfoLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents accountSourceTextLabel As System.Windows.Forms.Label
    Friend WithEvents transactionInfoLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents basingLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents transactionSourceLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents subcategoryLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents generalPropsLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents mortgagedPropertyLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents mortgagedPropertyCheck As System.Windows.Forms.CheckBox
    Friend WithEvents mortgagedPropertyPicture As System.Windows.Forms.PictureBox
    Friend WithEvents mortgagedPropertyTextLabel As System.Windows.Forms.Label
    Friend WithEvents mortgagedPropertyLink As System.Windows.Forms.LinkLabel
    Friend WithEvents helpTips As System.Windows.Forms.ToolTip
    Friend WithEvents confirmedHelpPicture As System.Windows.Forms.PictureBox
    Friend WithEvents reportShownCheck As System.Windows.Forms.CheckBox
    Friend WithEvents attachedFilePicture As System.Windows.Forms.PictureBox

    ''' <summary>
    ''' Fixed placeholder layout: document type, "№" and number, then expense kind or income source
    ''' split by "/", then a note in parentheses. It is also the starting value of
    ''' _autoPaymentBasing below, so automatic basing text begins as this template.
    ''' </summary>
    Private Const _documentHeaderTemplate As String = "Тип_документа № Номер_документа Вид_расхода/Источник_поступления (Примечание)"
    ''' <summary>
    ''' The two prompt texts mean "select queue" and "do not add". They are Const, unlike the queue
    ''' captions further down, which are ordinary fields and can be reassigned at run time.
    ''' </summary>
    Private Const _selectQueuePrompt As String = "выбрать очередь"
    Private Const _doNotAddPrompt As String = "не добавлять"

    Private _manProcId As System.Guid
    ''' <summary>
    ''' _accountData, AccountSet and _claimRegistryTemp are created with the form, so they are never
    ''' Nothing before loading. _debtorAccountData and _claimRegistry start as Nothing and must be
    ''' assigned before they are used.
    ''' </summary>
    Private _accountData As OBVEVO.Data.AccountDS = New OBVEVO.Data.AccountDS()
    ''' <summary>
    ''' Typed only as IEnumerable, so readers should not assume a materialised list, an index or a
    ''' Count property.
    ''' </summary>
    Private _accountRows As System.Collections.Generic.IEnumerable(Of OBVEVO.Data.AccountDS.AccountRow)
    Private _debtorAccountData As OBVEVO.Data.DeptorAccountDS
    ''' <summary>
    ''' Both AccountItem2 lists start as Nothing rather than empty, so any code that adds to them
    ''' needs them assigned first.
    ''' </summary>
    Private _claimItemsA As System.Collections.Generic.List(Of AccountItem2)
    Private _claimItemsB As System.Collections.Generic.List(Of AccountItem2)
    Private _claimRegistry As OBVEVO.Data.CreditorRegistryDS
    Private _claimRegistryTemp As OBVEVO.Data.CreditorRegistryDS = New OBVEVO.Data.CreditorRegistryDS()
    ''' <summary>
    ''' Both SelectionInfo lists start as Nothing, the same as the claim item lists above.
    ''' </summary>
    Private _selectionList As System.Collections.Generic.List(Of GARTARO.Data.CS.BankruptcyEstate.SelectionCollateralProperty.SelectionInfo)
    Private _collateralSelections As System.Collections.Generic.List(Of GARTARO.Data.CS.BankruptcyEstate.SelectionCollateralProperty.SelectionInfo)
    Private _dbTransaction As System.Data.IDbTransaction
    ''' <summary>
    ''' Public and created eagerly, so a caller can set options on it straight after New and before
    ''' showing the form.
    ''' </summary>
    Public FormSettings As FormOptions = New FormOptions()
    ''' <summary>
    ''' ReadOnly logger named after the form type. Each instance gets it once at construction.
    ''' </summary>
    Private ReadOnly _log As log4net.ILog = log4net.LogManager.GetLogger(GetType(AccountTransactionForm))
    ''' <summary>
    ''' Public despite the underscore prefix, so outside code can read and assign it. It starts as
    ''' Guid.Empty.
    ''' </summary>
    Public _transactionId As System.Guid = System.Guid.Empty
    Private _accountingType As OBVEVO.Data.DBCommon.AccountingTypeEnum
    Private _accountId As System.Guid
    Private _isCopy As Boolean
    Private _accountCategoryCash As OBVEVO.Data.BO.AccountCategoryCash
    Private _isNewRecord As Boolean
    Private _logMessagePrefix As String = String.Empty
    Private _logDetailPrefix As String = String.Empty
    ''' <summary>
    ''' Starting values before any data is loaded: an amount of zero and an empty notes string.
    ''' </summary>
    Private _amountValue As Decimal = 0D
    Private _notesText As String = String.Empty
    Private _categoryName As String
    Public AccountSet As OBVEVO.Data.AccountDS = New OBVEVO.Data.AccountDS()
    Private _contactId As System.Guid
    Private _debtorName As String = String.Empty
    ''' <summary>
    ''' _currentClaimId and _openedClaimId both start as Guid.Empty. _claimQueue has no initializer
    ''' and so starts at 0.
    ''' </summary>
    Private _currentClaimId As System.Guid = System.Guid.Empty
    Private _claimQueue As Integer
    Private _claimNumberLine As Integer = 0
    Private _dialogSuppressed As Boolean = False
    Private _debtorDebtUpdated As Boolean = False

    Private _firstQueueLabel As String = "в 1-ю очередь (судебные расходы; вознаграждение АУ; иные обязательные расходы на процедуру)"
    ''' <summary>
    ''' Holds exactly the same text as _physicalQueueNameB. Editing one caption does not change the
    ''' other.
    ''' </summary>
    Private _defaultQueueLabel As String = "в 2-ю очередь (заработная плата)"
    Private _nonPhysicalQueueNameC As String = "в 3-ю очередь (оплата деятельности лиц, привлеченных АУ)"
    Private _fourthQueueLabel As String = "в 4-ю очередь (эксплуатационные платежи)"
    Private _fifthQueueLabel As String = "в 5-ю очередь (иные платежи)"
    Private _firstQueueAlimonyLabel As String = "в 1-ю очередь (алименты; судебные расходы; вознаграждение АУ; иные обязательные расходы на процедуру)"
    Private _physicalQueueNameB As String = "в 2-ю очередь (заработная плата)"
    Private _physicalQueueNameC As String = "в 3-ю очередь (плата за жилое помещение и коммунальные услуги)"
    Private _fourthQueueOtherLabel As String = "в 4-ю очередь (иные платежи)"
    ''' <summary>
    ''' These notes restate the captions in "(N очередь, это: ...)" form, in the same two groupings
    ''' of five and then four. Keep the wording in step with the captions when either is changed.
    ''' </summary>
    Private _firstQueueNote As String = "(1 очередь, это: судебные расходы; вознаграждение АУ; иные обязательные расходы на процедуру)"
    ''' <summary>
    ''' Identical in text to _fullQueueNamePhysical13, just as the two 2nd-queue captions are
    ''' identical.
    ''' </summary>
    Private _fullQueueNameNonPhysical13 As String = "(2 очередь, это: заработная плата)"
    Private _fullQueueNameNonPhysical14 As String = "(3 очередь, это: оплата деятельности лиц, привлеченных АУ)"
    Private _fourthQueueNote As String = "(4 очередь, это: эксплуатационные платежи)"
    Private _fifthQueueNote As String = "(5 очередь, это: иные платежи)"
    Private _firstQueueNoteAlimony As String = "(1 очередь, это: алименты; судебные расходы; вознаграждение АУ; иные обязательные расходы на процедуру)"
    Private _fullQueueNamePhysical13 As String = "(2 очередь, это: заработная плата)"
    Private _fullQueueNamePhysical14 As String = "(3 очередь, это: плата за жилое помещение и коммунальные услуги)"
    Private _fourthQueueNoteOther As String = "(4 очередь, это: иные платежи)"

    ''' <summary>
    ''' These are plain mutable integers, not constants. _bankFeeQueueIndex through _queueIndex15
    ''' run 0 to 4 in sequence, while _claimsQueueIndex is 5 and _nonPhysicalQueueIndexAccountTarget
    ''' is 6.
    ''' </summary>
    Private _claimsQueueIndex As Integer = 5
    Private _nonPhysicalQueueIndexAccountTarget As Integer = 6
    Private _bankFeeQueueIndex As Integer = 0
    Private _queueIndex12 As Integer = 1
    Private _queueIndex13 As Integer = 2
    Private _queueIndex14 As Integer = 3
    Private _queueIndex15 As Integer = 4
    ''' <summary>
    ''' The two default indexes differ by one: 4 for the physical variant and 5 for the non-physical
    ''' one.
    ''' </summary>
    Private _defaultQueueIndexPhysical As Integer = 4
    Private _defaultQueueIndexNonPhysical As Integer = 5

    ''' <summary>
    ''' Every flag in this block starts False except _isAutoBasing, which starts True.
    ''' </summary>
    Private _basingHintShown As Boolean = False
    Private _hasDebitFlagC As Boolean = False
    Private _hasDebitFlagD As Boolean = False
    Private _isAmountEdited As Boolean = False
    Private _canAddMore As Boolean = False
    Private _hasOriginalTransaction As Boolean = False
    Private _hasChanges As Boolean = False
    Private _isPhysicalDebtor As Boolean = False
    Private _isAmountFocused As Boolean = False
    Private _isAutoBasing As Boolean = True
    Private _isSourceEdited As Boolean = False
    Private _amountChanged As Boolean = False
    Private _categoryChanged As Boolean = False
    Private _claimStatusChanged As Boolean = False
    Private _isConfirmEdited As Boolean = False
    Private _isAttachEdited As Boolean = False
    Private _isCollateralSource As Boolean = False
    Private _cancelledStatusChanged As Boolean = False

    ''' <summary>
    ''' Created empty rather than left as Nothing, so it can be enumerated or added to without a
    ''' prior check.
    ''' </summary>
    Private _fileNames As System.Collections.Generic.List(Of String) = New System.Collections.Generic.List(Of String)()
    Private _procedureNumber As String = String.Empty
    Private _debtorName2 As String = String.Empty
    ''' <summary>
    ''' Automatic basing text begins as the document header template, while the custom basing text
    ''' begins empty.
    ''' </summary>
    Private _autoPaymentBasing As String = _documentHeaderTemplate
    Private _customPaymentBasing As String = String.Empty
    ''' <summary>
    ''' Created together with the form, so it is available from construction onward.
    ''' </summary>
    Private _amountCalculator As LivingWageBridge = New LivingWageBridge()
    Private ReadOnly _projectGroup As GARTARO.Domain.ProjectGroup
    Private _photoBo As OBVEVO.FM.PhotoBO
    Private _attachedFiles As GARTARO.Data.CS.AttachedFile.AttachedFile
    ''' <summary>
    ''' Kept apart from _amountValue. Both start at 0D.
    ''' </summary>
    Private _calculatedAmount As Decimal = 0D
    Private _isFileLoaded As Boolean = False
    Private _isClosing As Boolean = False
    Private _openedClaimId As System.Guid = System.Guid.Empty
    Private _managerProcedureRow As OBVEVO.Data.ManagerProcedureDS.ManagerProcedureRow

    Public Sub New()
        InitializeComponent()
        ' Attached here rather than before InitializeComponent, because cmbCategory is only
        ' created there and adding a handler to Nothing would throw. Every handler added here is
        ' removed again in Dispose, so keep the two lists in step.
        AddHandler cmbCategory.TextChanged, AddressOf OnTransferTypeChanged
        AddHandler cmbCategory.CreateItemClicked, AddressOf AddNewCategory
    End Sub

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Managed members are released only when disposing is True. On the finalizer path, where
        ' it is False, those objects may already have been finalized.
        If disposing Then
            ' This check lets Dispose run without error even if InitializeComponent failed before
            ' cmbCategory was created.
            If Not cmbCategory Is Nothing Then
                ' RemoveHandler matches by target object and method, so AddressOf on the same
                ' methods of this instance finds the delegates added in New and detaches them.
                RemoveHandler cmbCategory.TextChanged, AddressOf OnTransferTypeChanged
                RemoveHandler cmbCategory.CreateItemClicked, AddressOf AddNewCategory
            End If
            ' Disposing the container releases every component that was added to it. It is skipped
            ' when the container was never created.
            If Not (_components Is Nothing) Then
                _components.Dispose()
            End If
        End If
        ' Runs whether disposing is True or False, so the base form always releases its own window
        ' and resources.
        MyBase.Dispose(disposing)
    End Sub

End Class
End Namespace
