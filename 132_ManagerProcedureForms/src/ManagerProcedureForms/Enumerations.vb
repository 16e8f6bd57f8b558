' Declares the named value sets that forms use to pass choices, kinds, stages and periods; members
' without explicit values number from 0 in declaration order.
Namespace ManagerProcedureForms
''' <summary>
''' RegistrationChoice and ProcedureStep give None and BackToSelectProcedure the same numbers, 0 and
''' 1, so those two members map across by integer value; the later members differ.
''' </summary>
Public Enum RegistrationChoice
    None = 0
    BackToSelectProcedure = 1
    RegisterProcedure = 2
    Cancel = 3
    StandartForm = 4
End Enum

Public Enum ProcedureStep
    None = 0
    BackToSelectProcedure = 1
    SkipExchange = 2
    StartProcedureRegister = 3
End Enum

Public Enum AccountKind
    ManagerAccount
    DebtorAccount
    PledgeAccount
    DepositAccount
    CashAccount
End Enum

''' <summary>
''' Numbering starts at 1, so a default zero value of this type matches no member.
''' </summary>
Public Enum ClaimFilter
    All = 1
    Debt = 2
    DeptorsProperty = 3
End Enum

Public Enum PartyKind
    Debtor
    Spouse
    Subsidiary
    Bank
    CreditorsNotification
End Enum

Public Enum ProcessStage
    StartProcess
    ErrorProcess
    CancelProcess
    WarningProcess
    EndProcess
End Enum


Public Enum ReportKind
    Standart
    Builder
    Physical
End Enum

Public Enum RealEstateKind
    LandPlot
    Building
    Constructions
    InsulatedSpace
End Enum

Public Enum RegistrationMode
    Always = 0
    Proc = 1
    Group = 2
    ProcOrGroup = 3
End Enum

Public Enum ClaimCategory
    UnequalCounter = 0
    PreferenceP2 = 1
    PreferenceP3 = 2
    DamageProperty = 3
End Enum

Public Enum ValidationState
    OKState
    WarningState
    ReadOnlyState
End Enum

Public Enum ProcedureNotice
    None
    DeptorChanged
    ProcedureDelete
    ActionReplacement
    MoveProcedure
    PacketRequest
End Enum

Public Enum ProcedureChoice
    None
    RegisterWithStandartForm
    ProcedureSelected
    Cancel
End Enum

Public Enum TableKind
    TableAction
    TableContact
    TableCreditor
    TableDeptor
    TableDocument
    TableManager
    TableProcedure
End Enum

Public Enum TreeNodeKind
    Root
    Folder
    FolderOpen
    File
    Link
End Enum

Public Enum KeyChoice
    Skip
    NewKey
    OldKey
    SupportKey
End Enum

''' <summary>
''' Values step by three, from 3 to 12, so casting to Integer gives these numbers, not the positions
''' 0 to 3.
''' </summary>
Public Enum QuarterPeriod
    OneQuarter = 3
    TwoQuarter = 6
    ThreeQuarter = 9
    FourQuarter = 12
End Enum

Public Enum PeriodUnit
    Day
    Month
    TwoMonth
    Quarter
    HalfYear
    Year
End Enum

Public Enum NodeVisibility
    Expanded
    Collapsed
    Hidden
End Enum

''' <summary>
''' Friend limits this to the same assembly; numbering starts at 1, so zero is no member.
''' </summary>
Friend Enum CipherKind
    Des = 1
    Rc2 = 2
    Rijndael = 3
    TripleDes = 4
End Enum

End Namespace
