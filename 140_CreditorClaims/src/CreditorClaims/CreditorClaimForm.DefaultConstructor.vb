' Gives the claim form its starting state and releases its designer components. The constructor
' assigns defaults to every field and property, builds the designer controls with
' InitializeComponent, and then attaches one shared image list to three toolbars. Dispose releases
' the components container and then defers to the base form.
Imports Microsoft.VisualBasic.CompilerServices
Imports OBVEVO.Actions.FinManagerActions.Forms
Imports OBVEVO.ActionTypes
Imports OBVEVO.Common
Imports OBVEVO.CreditorRegistry.Models
Imports OBVEVO.Data
Imports OBVEVO.Domain
Imports OBVEVO.Support
Imports OBVEVO.UIBase
Imports OBVEVO.WebForms.BaseClasses

Namespace CreditorClaims
Partial Public Class CreditorClaimForm : Inherits System.Windows.Forms.Form : Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.Creditor.IExternalCreditor

    Private Shared ClassLogger As log4net.ILog = log4net.LogManager.GetLogger(GetType(CreditorClaimForm))

    ''' <summary>
    ''' Defaults are assigned before InitializeComponent, so anything the designer code reads
    ''' already holds these values.
    ''' </summary>
    Public Sub New()
        ClaimId = Guid.Empty
        FormMode = 0
        Part = 1
        ClaimId2 = Guid.Empty
        ManagerProcedureType = Guid.Empty
        CascadeDelete = True
        ' A Date cannot be Nothing, so the largest representable date is stored as the starting
        ' value instead.
        _finalClaimDate = DateTime.MaxValue
        _isExcluded = False
        _reviewComment = String.Empty
        _objectionText = String.Empty
        ReasonDateAutoFilled = True
        DateInInvalid = False
        ClaimDateInvalid = False
        IsInitialized = False
        ' These collections and data sets are created here, so they are never Nothing after
        ' construction, unlike _claimRows, PendingContact and _creditor, which start as Nothing.
        Session = New SettingFlagsBuilder()
        _creditorRegistryData = New CreditorRegistryDS()
        OriginalRegistry = New CreditorRegistryDS()
        _claimRows = Nothing
        AllClaimsRegistry = New CreditorRegistryDS()
        CoOwnerIds = New List(Of Guid)()
        ExcludedContactIds = New List(Of Guid)()
        _pawnSelectionCount = 0
        IsSaveRequested = False
        _isCreditorChanged = False
        IsCoOwnerEdit = False
        _canVote = False
        ShouldFocusRubBox = False
        ContactId = Guid.Empty
        _creditorName = String.Empty
        _creditorInn = String.Empty
        _creditorOgrn = String.Empty
        _isIndividual = False
        _documentNumber = String.Empty
        _reasonText = String.Empty
        _contactPhone = String.Empty
        _contactEmail = String.Empty
        IsSubmitted = False
        _contactId = Guid.Empty
        MatchedCourtName = String.Empty
        CreditorName = String.Empty
        PendingContact = Nothing
        _creditor = Nothing
        ' CType throws InvalidCastException if AMABaseController.Instance does not implement
        ' MainController, so the form cannot be built without a compatible controller.
        MainController = CType(AMABaseController.Instance, MainController)
        _actionText = String.Empty
        _logMessage = String.Empty
        CaseBookId = Guid.Empty
        _charWidthScale = 1.0
        _itemListData = New ItemListDS()
        _accountDataSet = New AccountDS()
        ItemList = New List(Of OBVEVO.Domain.ItemInfo.ItemInfo)()
        OpenExpenseId = Guid.Empty
        IsPawnStatisticSent = False
        _hasChanges = False
        _changeMark = New ОтметкаОбИзменении()
        _exclusion = New ИсключениеТребованияИзРеестра()
        ' This instance logger is requested for the same type as the shared ClassLogger above.
        _log = log4net.LogManager.GetLogger(GetType(CreditorClaimForm))
        SelectTabOnLoadForm = Nothing
        ShowVoteWarning = False
        InitializeComponent()
        ' Clearing each toolbar's ImageList first makes the next line a change from Nothing to
        ' ilsCommands rather than a reassignment of the same list; all three toolbars get this
        ' treatment.
        ctlCoOwnersToolbar.ImageList = Nothing
        ctlCoOwnersToolbar.ImageList = ilsCommands
        ctlPawnToolBar.ImageList = Nothing
        ctlPawnToolBar.ImageList = ilsCommands
        ctlToolBar.ImageList = Nothing
        ctlToolBar.ImageList = ilsCommands
    End Sub

    ''' <summary>
    ''' The components container is released only when disposing is True, while the base Dispose
    ''' runs in both cases.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso _components IsNot Nothing Then
            _components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

End Class
End Namespace
