' Builds the report element for a citizen debtor. It is a group holding the debtor's name in six
' grammatical cases, identifiers and related attributes, with nested elements for addresses, the
' passport, five kinds of bank account and the spouse. ParamIdentities merges this class's own ids
' with those of the passport and spouse elements, so those two children's parameters are reported
' together with the debtor's. During evaluation the context is treated as a DocumentGenerator. The
' fictitious-bankruptcy attribute is computed from the judge name, the debtor's genitive name and
' the first manager-procedure row before base evaluation continues.
Imports OBVEVO.Reports.CS.ReportLib
Imports OBVEVO.Reports.CS.ReportLib.OfficeAddin
Imports OBVEVO.Domain
Imports OBVEVO.FM

''' <summary>
''' Физическое лицо
''' </summary>
<Action("Гражданин", "Гражданин")>
Public Class EPhysical
    Inherits AMAElement

    Public Overrides ReadOnly Property ParamIdentities As Long()
        Get
            ' The order is own ids, then passport, then spouse. List.AddRange does not filter, so
            ' an id repeated across the arrays would appear twice. The account elements' ids are
            ' not merged here.
            Dim identities As New List(Of Long)
            identities.AddRange(Me._ownParamIdentities)
            identities.AddRange(EPhysicalPassport._paramIdentities)
            identities.AddRange(ESpouse._paramIdentities)
            Return identities.ToArray
        End Get
    End Property

    Protected Overrides Sub _Eval(context As Object)
        ' DirectCast throws InvalidCastException when context is not a DocumentGenerator, so this
        ' element can only be evaluated with that generator.
        Dim gen As DocumentGenerator = DirectCast(context, DocumentGenerator)
        Dim JudgeName As String = gen.GetJudgeName
        Dim debtorFioRod As String = gen.GetPhysicalDebtorFioRod
        Dim FictitiousBankruptcyEvidence As New FictitiousBankruptcyEvidence(gen.GetFirstManagerProcedureRow)
        ' The computed text is stored before MyBase._Eval runs, so it is already in the attribute
        ' when base evaluation proceeds.
        fictitious_bankruptcy_evidence.Value = FictitiousBankruptcyEvidence.GetFictitiousBankruptcyEvidence(JudgeName, debtorFioRod)
        MyBase._Eval(context)
    End Sub

    Sub New()
        MyBase.New("Гражданин", ElementKind.Group, "Гражданин-должник")
        ' Children are appended in this order: the two addresses, the passport, the five accounts,
        ' then the spouse.
        Me.AppendChild(New EPhysicalRegAddress())
        Me.AppendChild(New EPhysicalActualAddress())
        Me.AppendChild(New EPhysicalPassport())
        Me.AppendChild(New EPhysicalPrimaryAccount())
        Me.AppendChild(New EPhysicalBankAccount())
        Me.AppendChild(New EPhysicalMakingsAccount())
        Me.AppendChild(New EPhysicalMortageAccount())
        Me.AppendChild(New EPhysicalConfiscatedBuildingAccount())

        Me.AppendChild(New ESpouse())
    End Sub

    <AMAAttribute(552, "ФИО", "____________")> <Action("ФИО (им. пад.)")> Protected fio As Attribute
    <AMAAttribute(553, "ФИО.Род", "________________________")> <Action("ФИО (род. пад.)")> Protected fioRod As Attribute
    <AMAAttribute(561, "ФИО.Дат", "________________________")> <Action("ФИО (дат. пад.)")> Protected fioDat As Attribute
    <AMAAttribute(889, "ФИО.Вин", "________________________")> <Action("ФИО (вин. пад.)")> Protected fioVin As Attribute
    <AMAAttribute(554, "ФИО.Твор", "________________________")> <Action("ФИО (твор. пад.)")> Protected fioTvor As Attribute
    <AMAAttribute(890, "ФИО.Пред", "________________________")> <Action("ФИО (пред.пад.)")> Protected fioPred As Attribute
    <AMAAttribute(580, "ИО_Фамилия", "________________________")> <Action("И.О. Фамилия")> Protected fioShortname As Attribute
    <AMAAttribute(559, "СНИЛС", "________________")> <Action("СНИЛС")> Protected snils As Attribute
    <AMAAttribute(20, "ИНН", "________________")> <Action("ИНН")> Protected inn As Attribute
    <AMAAttribute(615, "Адрес_рег_с_текстом", "регистрация по месту жительства: ________________________")> <Action("Адрес регистрации с текстом")> Protected addressWithText As Attribute
    <AMAAttribute(659, "Лица_находящиеся_на_иждивении", "________________")> <Action("Лица,находящиеся на иждивении")> Protected deptor_dependents As Attribute
    <AMAAttribute(673, "Формулировка_предыдущие_фио", "")> <Action("Формулировка_предыдущие_фио")> Protected previous_fio_listFull As Attribute
    <AMAAttribute(674, "Формулировка_предыдущие_фио_только_фио", "")> <Action("Формулировка предыдущие фио (только ФИО)")> Protected previous_fio_listShort As Attribute
    <AMAAttribute(694, "Признаки_фикт_банкротства", "")> <Action("Выявление признаков фиктивного банкротства")> Protected fictitious_bankruptcy_evidence As Attribute
    <AMAAttribute(698, "Несостоятельным_ой", "")> <Action("Несостоятельным(ой)")> Protected debtor_insolvent As Attribute
    <AMAAttribute(750, "Него_Неё", "________________")> <Action("Него(Неё)")> Protected his_her As Attribute
    <AMAAttribute(872, "Дата_смерти", "________________")> <Action("Дата смерти")> Protected death_date As Attribute
    'Фактические реквизиты должника
    Protected _regAddress As EPhysicalRegAddress = Nothing
    Protected _actualAddress As EPhysicalActualAddress = Nothing
    Protected _passport As EPhysicalPassport = Nothing
    Protected _primAccount As EPhysicalPrimaryAccount = Nothing
    Protected _nonopAccount As EPhysicalBankAccount = Nothing
    Protected _makingsccount As EPhysicalMakingsAccount = Nothing
    Protected _collateralAccount As EPhysicalMortageAccount = Nothing
    Protected _confiscatedBuildingAccount As EPhysicalConfiscatedBuildingAccount = Nothing
    Protected _spouse As ESpouse = Nothing
    ''' <summary>
    ''' Seventeen ids, exactly the AMAAttribute ids of this class's seventeen attributes, listed in
    ''' a different order; adding an attribute means adding its id here as well.
    ''' </summary>
    Private ReadOnly _ownParamIdentities As Long() = {20, 552, 553, 554, 561, 889, 890, 559, 580, 615, 659, 673, 674, 694, 698, 750, 872}
End Class
