' Declares the enums and small interfaces shared across the namespace. Most members carry explicit
' numbers, so a stored or cast value maps to a fixed member.
Namespace CreditorClaims

Public Enum ProcedureStepResult
    None = 0
    ''' <summary>
    ''' ProcedureNavigation shares some member names, but their numbers differ after 1, so casting
    ''' between the two enums does not preserve meaning.
    ''' </summary>
    BackToSelectProcedure = 1
    SkipExchange = 2
    StartProcedureRegister = 3
End Enum

Public Enum ProcedureNavigation
    None = 0
    BackToSelectProcedure = 1
    RegisterProcedure = 2
    Cancel = 3
    StandartForm = 4
End Enum

Public Enum PaymentPeriod As Integer
    Day = 0
    Month = 1
    TwoMonth = 2
    Quarter = 3
    HalfYear = 4
    Year = 5
End Enum

Public Enum AddressKind As Integer
    LegalAddress = 0
    HomeAddress = 1
    ReporterAddress = 2
    ''' <summary>
    ''' -1 lies outside the 0 to 2 range of the real address kinds.
    ''' </summary>
    DefaultAddress = -1
End Enum

Public Enum PartyKind As Integer
    Debtor = 0
    Spouse = 1
    Subsidiary = 2
    Bank = 3
    CreditorsNotification = 4
End Enum

Public Enum TableKind As Integer
    TableAction = 0
    TableContact = 1
    TableCreditor = 2
    TableDeptor = 3
    TableDocument = 4
    TableManager = 5
    TableProcedure = 6
End Enum

Public Enum TreeNodeKind As Integer
    Root = 0 ' Индефикаторы картинок
    Folder = 1
    FolderOpen = 2
    File = 3
    Link = 4
End Enum

Public Enum KeyChoice
    Skip = 0
    NewKey = 1
    OldKey = 2
    SupportKey = 3
    ' The online variant of AuthorizationForm (the key comes from the licence server).
    OnLine = 4
End Enum

Public Enum CreditorPreference ' Тип обременения
    UnequalCounter = 0
    PreferenceP2 = 1
    PreferenceP3 = 2
    DamageProperty = 3
End Enum

Public Enum AccountKind
    ManagerAccount = 0
    DebtorAccount = 1
    PledgeAccount = 2
    DepositAccount = 3
    CashAccount = 4
End Enum

Public Enum ProcedureChange
    None = 0
    DeptorChanged = 1
    ProcedureDelete = 2
    ActionReplacement = 3
    MoveProcedure = 4
    PacketRequest = 5
End Enum

Public Enum ActionVisibility ' Прайоритет обработки
    Always = 0 ' на всегда
    Proc = 1 ' генерить при создании процедуры
    Group = 2 ' генерить при исполнеии группы действий
    ''' <summary>
    ''' Numerically 3 equals Proc Or Group, but the enum is not marked Flags.
    ''' </summary>
    ProcOrGroup = 3 ' генерить при исполнеии группы действий или создании процедуры
End Enum

Public Enum RegistrationChoice
    None = 0
    RegisterWithStandartForm = 1
    ProcedureSelected = 2
    Cancel = 3
End Enum

Public Enum PropertyKind ' Типы объектов залога
    LandPlot = 0
    Building = 1
    Constructions = 2
    InsulatedSpace = 3
End Enum

''' <summary>
''' Each value is the number of months through the end of its quarter, so a cast gives 3, 6, 9 or 12
''' directly.
''' </summary>
Public Enum QuarterMonth As Integer
    OneQuarter = 3
    TwoQuarter = 6
    ThreeQuarter = 9
    FourQuarter = 12
End Enum

Public Enum ObjectKind
    Standart = 0
    Builder = 1
    Physical = 2
End Enum


''' <summary>
''' Paired with IProcedureObserver, which adds and removes notifiers of this type.
''' </summary>
Public Interface IUpdateNotifier
    Sub ShowNotifyUpdate(messageText As String)
End Interface

Public Interface IProcedureObserver
    Sub ApplyNotifier(notifier As IUpdateNotifier)
    Sub RemoveNotifier(notifier As IUpdateNotifier)
    Sub Reset()
End Interface


''' <summary>
''' Members are implicitly numbered 0 to 4, so StartProcess is the default value.
''' </summary>
Public Enum ProcessState
    StartProcess
    ErrorProcess
    CancelProcess
    WarningProcess
    EndProcess
End Enum

''' <summary>
''' Des is 1 and the following members count up, so TripleDes is 4 and 0 names no algorithm.
''' </summary>
Friend Enum CipherAlgorithm
    Des = 1
    Rc2
    Rijndael
    TripleDes
End Enum

Public Enum ItemState ' State элемента
    OKState = 0
    WarningState = 1
    ReadOnlyState = 2
End Enum

''' <summary>
''' All starts at 1, so the default value 0 is not a named member.
''' </summary>
Public Enum DebtFilterKind
    All = 1
    Debt
    DeptorsProperty
End Enum

Public Enum NodeExpansion
    Expanded = 0
    Collapsed = 1
    Hidden = 2
End Enum

End Namespace
