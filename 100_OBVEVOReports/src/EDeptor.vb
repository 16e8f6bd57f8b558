' Describes the debtor enterprise as a report element. Its attribute fields carry numeric
' parameter ids, captions and blank placeholders, and seven child elements cover info, two
' addresses and four kinds of bank account. ParamIdentities collects the ids this element and its
' children need, adding account ids only for tags that are present. _Eval expects a
' DocumentGenerator, fills the bank-card and financial-investment tables from the debtor and
' procedure ids it carries, then runs the base evaluation.
Imports OBVEVO.Reports.CS.ReportLib

<OfficeAddin.Action("Предприятие", "Предприятие")>
Public Class EDeptor : Inherits AMAElement
    Public Overrides ReadOnly Property ParamIdentities() As Long()
        Get
            ' The element's own ids and those of the info and both address children are always
            ' included, and with no tag list no account ids are added. For a tag list holding only
            ' "Счета.Текущий" the result is own ids, info, registered address, postal address,
            ' then current-account ids, in that order.
            Dim res As New ArrayList
            res.AddRange(_ParamIdentities)
            res.AddRange(EDeptorInfo._ParamIdentities)
            res.AddRange(EDeptorRegAddress._ParamIdentities)
            res.AddRange(EDeptorPostAddress._ParamIdentities)
            If Not TagList Is Nothing Then
                If Contains("Счета.Основной") Then
                    res.AddRange(EDeptorPrimaryAccount._ParamIdentities)
                End If

                If Contains("Счета.Неосновной") Then
                    res.AddRange(EDeptorBankAccount._ParamIdentities)
                End If

                If Contains("Счета.Текущий") Then
                    res.AddRange(EDeptorCurrentAccount._ParamIdentities)
                End If

                If Contains("Счета.Задатки") Then
                    res.AddRange(EDeptorBankMakingsAccount._ParamIdentities)
                End If
            End If

            ' ToArray with GetType(Long) needs every element to be a Long, which holds because
            ' each source is a Long array.
            Return res.ToArray(GetType(Long))
        End Get
    End Property

    Protected Overrides Sub _Eval(ByVal context As Object)
        ' The context is converted implicitly, so anything other than a DocumentGenerator fails
        ' here at run time.
        Dim c As DocumentGenerator = context

        ' Both tables are assigned before MyBase._Eval runs, so the base evaluation happens with
        ' them already set.
        Dim cards = New DebtorCardsTable(c.DeptorID)
        debtorCardsTable.Value = cards.GetTableDebtorBankCards()

        'Таблица "сведения о финансовых вложениях"
        Dim invest = New InvestmentsFinancialTable(c.ManProcID)
        financialInvestmentsTable.Value = invest.GetTable()

        MyBase._Eval(context)
    End Sub

    ''' <summary>
    ''' Holds the same 17 ids as the AMAAttribute declarations in this class, and ParamIdentities
    ''' reads this array, so an attribute added below needs its id added here too.
    ''' </summary>
    Protected Shared _ParamIdentities As Long() = {295, 28, 296, 107, 108, 473, 687, 652, 688, 493, 494, 495, 496, 581, 620, 686, 756}
    <OfficeAddin.Action("Наименование")> _
    <AMAAttribute(28, "Наименование", "____________")> _
    Protected shortName As Attribute
    <OfficeAddin.Action("Полное наименование")> _
    <AMAAttribute(295, "Полное_наименование", "________________________")> _
    Protected fullName As Attribute

    Protected _info As EDeptorInfo = Nothing

    <OfficeAddin.Action("Виды деятельности")> _
    <AMAAttribute(108, "Виды_деятельности", "________________")> _
    Protected activity As Attribute

    ''' <summary>
    ''' _0, _1 and _2 hold no data; they only carry Action attributes named Sep1, Sep2 and Sep3
    ''' between groups of fields.
    ''' </summary>
    <OfficeAddin.Action("Sep1", "Sep1")>
    Private _0 As Object

    Protected _regAddress As EDeptorRegAddress = Nothing
    Protected _postAddress As EDeptorPostAddress = Nothing

    <OfficeAddin.Action("Sep2", "Sep2")>
    Private _1 As Object

    ''' <summary>
    ''' The constructor always creates all four account children, while ParamIdentities reports
    ''' their ids only for matching tags.
    ''' </summary>
    Protected _primAccount As EDeptorPrimaryAccount = Nothing
    Protected _nonopAccount As EDeptorBankAccount = Nothing
    Protected _currentAccount As EDeptorCurrentAccount = Nothing
    Protected _nonopMakingsAccount As EDeptorBankMakingsAccount = Nothing
    <OfficeAddin.Action("Категория должника", True)> _
    <AMAAttribute(296, "Категория", "________________")> _
    Protected category As Attribute

    '-----------------------------------------------------------
    ' биографические данные
    '-----------------------------------------------------------
    <OfficeAddin.Action("Численность работников")> _
    <AMAAttribute(107, "Численность_работников", "____")> _
    Protected numEmploees As Attribute

    <OfficeAddin.Action("ФИО руководителя")> _
    <AMAAttribute(473, "Руководитель_ФИО", "____")> _
    Protected fioDirector As Attribute

    <OfficeAddin.Action("И.О. Фамилия руководителя")> _
    <AMAAttribute(687, "Руководитель_ИО_Фамилия", "____")> _
    Protected shortFioDirector As Attribute

    <OfficeAddin.Action("ФИО руководителя (род. пад)")> _
    <AMAAttribute(652, "Руководитель_ФИО.Род", "____")> _
    Protected fioDirectorRP As Attribute

    <OfficeAddin.Action("ФИО руководителя (дат. пад)")> _
    <AMAAttribute(688, "Руководитель_ФИО.Дат", "____")> _
    Protected fioDirectorDP As Attribute

    <OfficeAddin.Action("Факс", True)> _
    <AMAAttribute(493, "Факс", "________")> _
    Protected fax As Attribute
    <OfficeAddin.Action("Телефон")> _
    <AMAAttribute(494, "Телефон", "________")> _
    Protected phone As Attribute
    <OfficeAddin.Action("Код телефона")> _
    <AMAAttribute(495, "Код", "____")> _
    Protected phoneCode As Attribute
    <OfficeAddin.Action("Сотовый телефон")> _
    <AMAAttribute(496, "Сотовый", "________")> _
    Protected celphone As Attribute
    <OfficeAddin.Action("Электронная почта")> _
    <AMAAttribute(581, "Эл_почта", "________")> _
    Protected email As Attribute
    <OfficeAddin.Action("Контактные данные")> _
    <AMAAttribute(620, "Контактные_данные", "")> _
    Protected contactDetails As Attribute

    <OfficeAddin.Action("Sep3", "Sep3")>
    Private _2 As Object = Nothing
    ''' <summary>
    ''' Таблица банковских карт
    ''' </summary>
    ''' <remarks>686</remarks>
    <OfficeAddin.Action("Таблица банковских карт")>
    <AMAAttribute(686, "Таблица_банковских_карт", "________________________")>
    Protected debtorCardsTable As Attribute

    ''' <summary>
    ''' Таблица Сведения о финансовых вложениях
    ''' </summary>
    ''' <remarks>756</remarks>
    <OfficeAddin.Action("Таблица сведения о финансовых вложениях")>
    <AMAAttribute(756, "Таблица_сведения_о_финансовых_вложениях", "________________________")>
    Protected financialInvestmentsTable As Attribute

    ''' <summary>
    ''' Children are appended in a fixed order: info, registered address, postal address, then the
    ''' four account kinds.
    ''' </summary>
    Public Sub New()
        MyBase.New("Предприятие", ElementKind.Def, "Предприятие-должник")
        AppendChild(New EDeptorInfo)
        AppendChild(New EDeptorRegAddress)
        AppendChild(New EDeptorPostAddress)
        AppendChild(New EDeptorPrimaryAccount)
        AppendChild(New EDeptorBankAccount)
        AppendChild(New EDeptorCurrentAccount)
        AppendChild(New EDeptorBankMakingsAccount)
    End Sub
End Class
