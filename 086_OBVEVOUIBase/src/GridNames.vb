''' <summary>
''' Название гридов сохраняемых в БД
''' </summary>
Public Class GridNames
    ''' <summary>
    ''' The existing summary says these names are saved to the database, so editing a value makes
    ''' the code use a different stored name from the one already written. Every value except the
    ''' default-settings name ends in " grid" with a leading space, and that space is part of the
    ''' key.
    ''' </summary>
    Public Const AssemblyGridName As String = "Assembly grid"


    Public Const MassaAllByGroupGridName As String = "MassaAllByGroup grid"
    Public Const MassaAllByListGridName As String = "MassaAllByList grid"
    Public Const MassaGroupsGridName As String = "MassaGroups grid"
    Public Const DebtorsDebtGridName As String = "DebtorsDebt grid"
    Public Const DebtorsPropertyGridName As String = "DebtorsProperty grid"

    Public Const MailOutGridName As String = "MailOut grid"
    Public Const MailInGridName As String = "MailIn grid"
    Public Const MailRegistryGridName As String = "MailRegistry grid"
    Public Const MailAgreementGridName As String = "MailAgreement grid"
    Public Const MailOrderGridName As String = "MailOrder grid"
    Public Const MailOtherGridName As String = "MailOther grid"

    Public Const ProceduresTemplatesGridName As String = "Procedures templates grid"


    ''' <summary>
    ''' This block and the Accounting block omit "As String", but each value is still a string
    ''' literal with the same " grid" ending.
    ''' </summary>
    Public Const RegistryClaimGridName = "RegistryClaim grid"
    Public Const RegistryClaimCurGridName = "RegistryClaimCur grid"
    Public Const RegistryClaimBuildingsGridName = "RegistryClaimBuildings grid"
    Public Const RegistryCreditorGridName = "RegistryCreditor grid"
    Public Const RegistryCreditorCurGridName = "RegistryCreditorCur grid"

    Public Const AnalyticsGridName As String = "Analytics grid"

    Public Const AccountingSummaryGridName = "AccountingSummary grid"
    Public Const AccountingOutcomeGridName = "AccountingOutcome grid"
    Public Const AccountingIncomeGridName = "AccountingIncome grid"
    Public Const AccountingAllGridName = "AccountingAll grid"

    ''' <summary>
    ''' This value is the Russian phrase for "default". It names a saved-settings entry rather than
    ''' a grid, so it does not follow the " grid" pattern.
    ''' </summary>
    Public Const DefaultGridSettingsName As String = "По умолчанию"
End Class
