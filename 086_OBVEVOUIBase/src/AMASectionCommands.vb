''' <summary>
''' Holds string keys as public constants in a class that cannot be inherited and has no methods or
''' state, so callers only read these values. No two constants share a value, so each string maps
''' back to exactly one name. Most values are the member name followed by "Section". Because they
''' are Public Const, their values are copied into every assembly that uses them at compile time, so
''' changing a value here only takes effect in those assemblies once they are rebuilt.
''' </summary>
Public NotInheritable Class AMASectionCommands
    Public Const Action As String = "ActionSection"
    Public Const ActionName As String = "ActionNameSection"
    Public Const ActionGroup As String = "ActionGroupSection"

    Public Const Contact As String = "ContactSection"
    ''' <summary>
    ''' In this value and the two MassaAll values, "Section" comes before the suffix, not after it,
    ''' so the string cannot be built by appending "Section" to the member name.
    ''' </summary>
    Public Const ContactByType As String = "ContactSectionByType"
    Public Const ContactByProcedure As String = "ContactSectionByProcedure"

    Public Const Registry As String = "RegistrySection"
    Public Const RegistryCur As String = "RegistryCurSection"
    Public Const RegistryBuildings As String = "RegistryBuildingsSection"

    Public Const RegistryClaim As String = "RegistryClaimSection"
    Public Const RegistryCreditor As String = "RegistryCreditorSection"
    Public Const RegistryClaimCur As String = "RegistryClaimCurSection"
    Public Const RegistryCreditorCur As String = "RegistryCreditorCurSection"
    Public Const RegistryObjectBuildings As String = "RegistryObjectBuildingsSection"
    Public Const RegistryClaimBuildings As String = "RegistryClaimBuildingsSection"
    Public Const RegistryCreditorBuildings As String = "RegistryCreditorBuildingsSection"

    Public Const Mail As String = "MailSection"

    Public Const MailIn As String = "MailInSection"
    Public Const MailOut As String = "MailOutSection"
    Public Const MailRegistry As String = "MailRegistrySection"
    Public Const MailAgreement As String = "MailAgreementSection"
    Public Const MailOrder As String = "MailOrderSection"
    Public Const MailOther As String = "MailOtherSection"

    ''' <summary>
    ''' Mails and Mail differ by one letter in both name and value, and they are separate keys.
    ''' </summary>
    Public Const Mails As String = "MailsSection"

    Public Const Massa As String = "MassaSection"
    Public Const MassaAllByGroup As String = "MassaAllSectionByGroup"
    Public Const MassaAllByList As String = "MassaAllSectionByList"
    Public Const MassaDeptorsProperty As String = "MassaDeptorsPropertySection"

    Public Const FA As String = "FASection"
    Public Const Accounting As String = "AccountingSection"
    Public Const CashOperations As String = "CashOperationsSection"

    Public Const Assembly As String = "AssemblySection"
    Public Const AssemblyCreditor As String = "AssemblyCreditorSection"
    ''' <summary>
    ''' Unlike its neighbours, this value is a Russian sentence inside guillemets rather than an
    ''' identifier-style token. The outer parentheses only group the expression and are not part of
    ''' the string.
    ''' </summary>
    Public Const ElectroSK As String = ("«Перейти в раздел электронных собраний кредиторов»")
    Public Const AssemblyCommitteeCreditor As String = "AssemblyCommitteeCreditorSection"
    Public Const AssemblyWorker As String = "AssemblyWorkerSection"
    ''' <summary>
    ''' This value and every value from AnalyticsRequestHistoryWEB to the end of the class is a bare
    ''' name without the "Section" suffix.
    ''' </summary>
    Public Const AssemblyDevelopers As String = "AssemblyDevelopers"

    Public Const AccountingAll As String = "AccountingAllSection"
    Public Const AccountingSummary As String = "AccountingSummarySection"
    Public Const AccountingIncome As String = "AccountingIncomeSection"
    Public Const AccountingOutcome As String = "AccountingOutcomeSection"

    Public Const Analytics As String = "AnalyticsSection"
    Public Const AnalyticsRequestHistoryWEB As String = "AnalyticsRequestHistoryWEB"
    Public Const AnalyticsProfile As String = "AnalyticsProfile"
    Public Const AnalyticsCardIndex As String = "AnalyticsCardIndex"

    Public Const PersonalItemList As String = "PersonalItemList"

    Public Const Auction2 As String = "Auction2"
    Public Const Auction As String = "Auction"
    Public Const Scheduller As String = "Scheduller"
End Class
