' Declares the state of a COM-visible Windows Forms dialog for one creditor claim that implements
' IExternalCreditor: its designer controls, its fixed hint, status and sum texts, and the fields
' that carry claim, creditor, procedure and dataset state between handlers. Every control field
' except _components and _commitmentControl is declared WithEvents, so handlers can bind to it
' with Handles clauses. The Cyrillic type names and the Russian UI strings are used as they stand.
Imports OBVEVO.Common
Imports OBVEVO.UIBase
Imports OBVEVO.UIBase.UI
Imports OBVEVO.Data
Imports OBVEVO.CreditorRegistry.Models
Imports OBVEVO.WebForms.Interfaces.BrowsersExternal.Creditor
Imports GARTARO.EFRSB.DB.Datasets

Namespace CreditorClaims
<System.Runtime.InteropServices.ComVisible(True)>
Partial Public Class CreditorClaimForm
    Inherits System.Windows.Forms.Form
    Implements IExternalCreditor

#Region "Components"

    ''' <summary>
    ''' Disposing this IContainer disposes each component added to it, so components handed to it
    ''' need no separate Dispose call.
    ''' </summary>
    Private _components As System.ComponentModel.IContainer
    Friend WithEvents tabMain As System.Windows.Forms.TabControl
    Friend WithEvents tbpGeneral As System.Windows.Forms.TabPage
    Friend WithEvents tbpHistory As System.Windows.Forms.TabPage
    Friend WithEvents panTop As System.Windows.Forms.Panel
    Friend WithEvents panMain As System.Windows.Forms.Panel
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents lblDateIn As System.Windows.Forms.Label
    Friend WithEvents lblClaimNo As System.Windows.Forms.Label
    Friend WithEvents lblClaimDate As System.Windows.Forms.Label
    Friend WithEvents lblClaimDocumentType As System.Windows.Forms.Label
    Friend WithEvents lblIncludeReason As System.Windows.Forms.Label
    Friend WithEvents lblClaimSumTitle As System.Windows.Forms.Label
    Friend WithEvents dtpDateIn As OBVEVO.Common.DatePicker
    Friend WithEvents DatePicker2 As OBVEVO.Common.DatePicker
    Friend WithEvents ilsCommands As System.Windows.Forms.ImageList
    Friend WithEvents tipValidation As System.Windows.Forms.ToolTip
    ''' <summary>
    ''' The sort menus are legacy ContextMenu objects holding MenuItem entries, matching the legacy
    ''' ToolBar controls declared here rather than ContextMenuStrip and ToolStrip.
    ''' </summary>
    Friend WithEvents mnuSortPopup As System.Windows.Forms.ContextMenu
    ''' <summary>
    ''' A ToolBarButton has no Click event of its own; its ToolBar raises one ButtonClick event for
    ''' all its buttons, and a handler tells them apart through the event's Button argument.
    ''' </summary>
    Friend WithEvents ToolBarButton7 As System.Windows.Forms.ToolBarButton
    Friend WithEvents btnAdd As System.Windows.Forms.ToolBarButton
    Friend WithEvents btnChange As System.Windows.Forms.ToolBarButton
    Friend WithEvents btnDel As System.Windows.Forms.ToolBarButton
    Friend WithEvents btnRefresh As System.Windows.Forms.ToolBarButton
    Friend WithEvents btnSort As System.Windows.Forms.ToolBarButton
    Friend WithEvents txtClaimSumRub As OBVEVO.Common.CurrencyTextBox
    Friend WithEvents txtClaimNo As System.Windows.Forms.TextBox
    Friend WithEvents cbInclude As System.Windows.Forms.CheckBox
    Friend WithEvents ctlToolBar As System.Windows.Forms.ToolBar
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents lblClaimSum As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents lblPaidSum As System.Windows.Forms.Label
    Friend WithEvents lblRestSum As System.Windows.Forms.Label
    Friend WithEvents linkCreditor As OBVEVO.UIBase.UCObjectPicker
    Friend WithEvents cmbCreditorPercent As System.Windows.Forms.ComboBox
    Friend WithEvents tbpPawn As System.Windows.Forms.TabPage
    Friend WithEvents btnAddPawn As System.Windows.Forms.ToolBarButton
    Friend WithEvents btnPawnProperties As System.Windows.Forms.ToolBarButton
    Friend WithEvents btnDelPawn As System.Windows.Forms.ToolBarButton
    Friend WithEvents ToolBarButton4 As System.Windows.Forms.ToolBarButton
    Friend WithEvents btnRefreshPawn As System.Windows.Forms.ToolBarButton
    Friend WithEvents btnSortPawn As System.Windows.Forms.ToolBarButton
    Friend WithEvents mnuSortPawnPopup As System.Windows.Forms.ContextMenu
    Friend WithEvents ctlPawnToolBar As System.Windows.Forms.ToolBar
    Friend WithEvents pnlPawnInfoRestart As System.Windows.Forms.Panel
    Friend WithEvents pnlHistInfoRestart As System.Windows.Forms.Panel

    Friend WithEvents ctlPawnGrid As SingleClickDataGrid
    Friend WithEvents lblCommitment As System.Windows.Forms.Label
    Friend WithEvents lblCreditor As System.Windows.Forms.Label
    Friend WithEvents lblClaimSumRub As System.Windows.Forms.Label
    Friend WithEvents txtPercRate As System.Windows.Forms.TextBox
    Friend WithEvents lblPercRate As System.Windows.Forms.Label
    Friend WithEvents txtPercPeriod As System.Windows.Forms.TextBox
    Friend WithEvents lblPercPeriod As System.Windows.Forms.Label
    Friend WithEvents pvCreditor As OBVEVO.Common.PointValidate
    Friend WithEvents btnPercCalculate As System.Windows.Forms.Button
    ''' <summary>
    ''' Because this field is not WithEvents, its events cannot be bound with Handles clauses and
    ''' must be attached with AddHandler.
    ''' </summary>
    Friend _commitmentControl As UCCommitment
    Friend WithEvents mtbClaimDate As MaskedTextBox
    Friend WithEvents mtbReceiptDate As MaskedTextBox
    Friend WithEvents mtbClaimDocumentDate As MaskedTextBox
    Friend WithEvents mtbDateIn As MaskedTextBox
    Friend WithEvents mtbDateIncludeReason As MaskedTextBox
    Friend WithEvents ttHelp As ToolTip
    Friend WithEvents gbReview As GroupBox
    Friend WithEvents lnkReview As LinkLabel
    Friend WithEvents cbIsDenied As CheckBox
    Friend WithEvents lblPromt As Label
    Friend WithEvents linkMakingChanges As LinkLabel
    Friend WithEvents linkExclusionOfRequirement As LinkLabel
    Friend WithEvents lnkInstruction As LinkLabel
    Friend WithEvents linkEfrsbInclusionClaim As LinkLabel
    ''' <summary>
    ''' Clicks on cells of the link column accTransactionLinkCol arrive through this grid's
    ''' CellContentClick event, since the column raises no event of its own.
    ''' </summary>
    Friend WithEvents dgvHist As System.Windows.Forms.DataGridView
    Friend WithEvents numberLineCol As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dateInCol As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents paidDateCol As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents paidSumCol As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents restSumCol As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents accTransactionLinkCol As System.Windows.Forms.DataGridViewLinkColumn
    Friend WithEvents noteCol As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents pbClaimDateHelp As PictureBox
    Friend WithEvents mnuSortInfoPopup As ContextMenu

#End Region
#Region "Constants"

    ''' <summary>
    ''' Reads "Enter the name, INN or OGRN".
    ''' </summary>
    Private Const _searchHint As String = "Введите наименование, ИНН или ОГРН"
    ''' <summary>
    ''' ReviewMarkCode is UShort while the other codes are Byte; when they are compared, the Byte is
    ''' widened, so the comparison is numeric.
    ''' </summary>
    Private Const ReviewMarkCode As UShort = 1
    ''' <summary>
    ''' NoObjectionCode, ReviewCode and ObjectionCode are the distinct values 0, 1 and 2, so a
    ''' single Byte can hold any one of them.
    ''' </summary>
    Private Const NoObjectionCode As Byte = 0
    ''' <summary>
    ''' Reads "Click to set a withdrawal/objection mark on the claim".
    ''' </summary>
    Private Const _reviewHintText As String = "Кликните, чтобы указать отметку об отзыве/возражении на требование"
    Private Const ReviewCode As Byte = 1
    ''' <summary>
    ''' Reads "a WITHDRAWAL of the claim has been sent"; the uppercase word is part of the text
    ''' shown.
    ''' </summary>
    Private Const _withdrawalStatusText As String = "направлен ОТЗЫВ на требование"
    Private Const ObjectionCode As Byte = 2
    ''' <summary>
    ''' Reads "OBJECTIONS to the claim have been sent".
    ''' </summary>
    Private Const _objectionStatusText As String = "направлены ВОЗРАЖЕНИЯ на требование"
    ''' <summary>
    ''' The leading space lets this follow other text directly. For example,
    ''' String.Format(_sumFormatText, 1234567.5D) gives " в размере 1,234,567.50 руб." under an
    ''' English culture, because separators follow the current culture. The 0 in "#0" keeps one
    ''' integer digit, so 0.5 gives "0.50".
    ''' </summary>
    Private Const _sumFormatText As String = " в размере {0:#,#0.00} руб."

#End Region
#Region "Fields"

    ''' <summary>
    ''' Public, so code outside the class can set it directly; it is a separate field from the
    ''' private ClaimId2.
    ''' </summary>
    Public ClaimId As System.Guid
    Private FormMode As Byte
    Private Part As Byte
    Private ClaimId2 As Guid
    Private ManagerProcedureType As Guid
    Private CascadeDelete As Boolean
    Private _hasFinalClaim As Boolean
    Private _isDirty As Boolean
    ''' <summary>
    ''' Holds Date.MinValue until assigned, so any real date compares as later than it.
    ''' </summary>
    Private _finalClaimDate As Date
    Private _isExcluded As Boolean
    Private _reviewComment As String
    Private _objectionText As String
    Private ReasonDateAutoFilled As Boolean
    Private DateInInvalid As Boolean
    Private ClaimDateInvalid As Boolean
    ''' <summary>
    ''' IsInitialized and _isInitialized are separate Boolean fields; VB ignores case but not the
    ''' leading underscore, so the names do not clash.
    ''' </summary>
    Private IsInitialized As Boolean

    ''' <summary>
    ''' Public, so the caller can assign it before the form is used.
    ''' </summary>
    Public Session As SettingFlagsBuilder

    ''' <summary>
    ''' _creditorRegistryData and AllClaimsRegistry are two separate instances of the same dataset
    ''' type, so changes made to one do not show in the other.
    ''' </summary>
    Private _creditorRegistryData As OBVEVO.Data.CreditorRegistryDS
    Private OriginalRegistry As CreditorRegistryDS
    Private _claimRows As List(Of CreditorRegistryDS.CreditorClaimRow)
    Private AllClaimsRegistry As OBVEVO.Data.CreditorRegistryDS
    Private CoOwnerIds As List(Of Guid)
    Private ExcludedContactIds As List(Of Guid)
    Private _selectedClaimNo As String

    Private ProcedureRow As ManagerProcedureDS.ManagerProcedureRow
    Private _managerRow As ManagerDS.ManagerRow

    Private _isNewClaim As Boolean

    Private _pawnSelectionCount As Integer

    Private IsSaveRequested As Boolean
    Private _isCreditorChanged As Boolean
    Private IsCoOwnerEdit As Boolean
    Private IsFourthPriority As Boolean
    Private _isClosing As Boolean
    Public IsRestarting As Boolean
    Private _canVote As Boolean
    Private _isSaved As Boolean
    Private _isInitialized As Boolean
    Private _commitmentEnabled As Boolean
    Private _commitmentLocked As Boolean
    Private IsLocked As Boolean
    Private IsSumSplitEnabled As Boolean
    Private IsCtrlAPressed As Boolean
    Private ShouldFocusRubBox As Boolean
    ''' <summary>
    ''' ContactId is public and _contactId is private; they are distinct fields that both start as
    ''' Guid.Empty.
    ''' </summary>
    Public ContactId As Guid

    Private _creditorName As String
    Private _creditorInn As String
    Private _creditorOgrn As String
    Private _isIndividual As Boolean
    Private _documentNumber As String
    Private _reasonText As String
    Private _contactPhone As String
    Private _contactEmail As String
    Private IsSubmitted As Boolean
    Private _contactId As Guid
    Private MatchedCourtName As String
    ''' <summary>
    ''' A separate field from _creditorName; VB keeps them apart by the leading underscore, not by
    ''' case.
    ''' </summary>
    Private CreditorName As String
    Private PendingContact As OBVEVO.Analytics.Serialization.ContactFull
    Private _creditor As Кредитор
    Private MainController As MainController
    Private _actionText As String
    Private _logMessage As String
    Private CaseBookId As Guid
    Private _charWidthScale As Double
    Private _itemListData As ItemListDS
    Private _accountDataSet As AccountDS
    Private ItemList As List(Of OBVEVO.Domain.ItemInfo.ItemInfo)
    Private OpenExpenseId As Guid
    Private IsPawnStatisticSent As Boolean
    Private _hasChanges As Boolean
    'Пометки об изменении
    Private _changeMark As ОтметкаОбИзменении
    Private _exclusion As ИсключениеТребованияИзРеестра
    ''' <summary>
    ''' ReadOnly, so it can be assigned only in its declaration or in a constructor of this class.
    ''' </summary>
    Private ReadOnly _projectGroup As GARTARO.Domain.ProjectGroup
    ''' <summary>
    ''' A log4net logger; being ReadOnly, it is fixed once construction ends.
    ''' </summary>
    Private ReadOnly _log As log4net.ILog
    ''' <summary>
    ''' _efrsbDemandDataSet and _efrsbReceivedDataSet share the EfrsbDemandDS type but are distinct
    ''' references, so each must be assigned on its own.
    ''' </summary>
    Private _efrsbDemandDataSet As EfrsbDemandDS
    Private _efrsbReceivedDataSet As EfrsbDemandDS
    Private _efrsbMessageText As String
    Private _deptorRow As OBVEVO.Data.DeptorDS.DeptorRow
    ''' <summary>
    ''' Starts as False, like every other Boolean field here until it is assigned.
    ''' </summary>
    Private ShowVoteWarning As Boolean

#End Region

End Class
End Namespace
