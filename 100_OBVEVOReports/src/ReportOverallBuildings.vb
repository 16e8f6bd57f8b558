' Builds data elements for generated report documents. EProcedure groups the procedure's
' placeholder attributes and adds court, acting-manager, publication and insurance children in its
' constructor. Its _Eval fills two table attributes from the DocumentGenerator's procedure id
' before the base evaluation runs. ERawHtml turns a CRawHtml context into style and body
' attributes, which HtmlAttribute writes into XML as raw markup. ERegisters fills outgoing-mail,
' incoming-mail and creditor-claims tables from the same procedure id. RegistryBuildingsContext
' loads a manager procedure row and an optional creditor, then creates the RegistryBuildingsFacade
' that uses them.
Imports System.Xml
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Debtor.Main
Imports OBVEVO.Domain
Imports OBVEVO.Domain.CourtAddresses
Imports OBVEVO.FM
Imports OBVEVO.NameDeclension.Core
Imports OBVEVO.Reports.CS.ReportLib
Imports OBVEVO.Reports.CS.ReportLib.Core
Imports OBVEVO.SharpUtils
Imports OBVEVO.Subsidiary.Data
Imports OBVEVO.UI.Base

#Region "Все документы"
''' <summary>
''' Типовые параметры ТПП
''' </summary>
<OfficeAddin.Action("Процедура", "Процедура")>
Public Class EProcedure
    Inherits AMAElement

    'Параметры ТПП

    <OfficeAddin.Action("Наименование")>
    <AMAAttribute(443, "Наименование", "________________")>
    Protected Type As Attribute

    ''' <summary>
    ''' Object fields with an Empty action type, such as this one, carry no AMAAttribute and are
    ''' never read in this class; they only sit between groups of attribute fields.
    ''' </summary>
    <OfficeAddin.Action("Sep24", "Sep24", OfficeAddin.ActionTypes.Empty)>
    Private sep24 As Object
    ''' <summary>
    ''' Court child type. The constructor appends its own new instance as a child, and
    ''' EProcedureCourt._ParamIdentities is merged into ParamIdentities right after the own ids.
    ''' </summary>
    Protected _cort As EProcedureCourt

    ''' <summary>
    ''' Each AMAAttribute gives a numeric id, a name and a blank form string; for dates the form is
    ''' «__» _____ 20__ г., for text a run of underscores.
    ''' </summary>
    <AMAAttribute(289, "Дата_следующего_заседания", "«__» _____ 20__ г.")>
    <OfficeAddin.Action("Дата и время следующего заседания в АС")>
    Protected next_session_date As Attribute

    <AMAAttribute(852, "Дата_адрес_следующего_заседания", "«__» _____ 20__ г.")>
    <OfficeAddin.Action("Дата, время, адрес следующего заседания в АС")>
    Protected next_session_date_address As Attribute

    <AMAAttribute(710, "Десять_дней_до_даты_следующего_заседания", "«__» _____ 20__ г.")>
    <OfficeAddin.Action("10 дней до даты следующего заседания в АС")>
    Protected ten_days_before_next_session_date As Attribute

    <AMAAttribute(690, "Судья", "____________")>
    <OfficeAddin.Action("Судья")>
    Protected judge As Attribute

    <OfficeAddin.Action("Sep", "Sep", OfficeAddin.ActionTypes.Empty)>
    Private sep As Object

    <AMAAttribute(317, "Должность_АУ", "____________")>
    <OfficeAddin.Action("Должность управляющего")>
    Protected managerTitle As Attribute

    <AMAAttribute(318, "Должность_АУ_с_мал_буквы", "____________")>
    <OfficeAddin.Action("Должность управляющего (с мал. буквы)")>
    Protected managerTitleLower As Attribute

    <AMAAttribute(319, "Должность_АУ.Род", "____________")>
    <OfficeAddin.Action("Должность управляющего (род. пад.)")>
    Protected managerTitleRP As Attribute

    <AMAAttribute(579, "Должность_АУ.Дат", "____________")>
    <OfficeAddin.Action("Должность управляющего (дат. пад.)")>
    Protected managerTitleDP As Attribute

    <AMAAttribute(327, "Должность_АУ.Твор", "____________")>
    <OfficeAddin.Action("Должность управляющего (твор. пад.)")>
    Protected managerTitleTP As Attribute
    ''' <summary>
    ''' Acting-manager child type; its ids follow the court ids in ParamIdentities, and the
    ''' constructor appends a separate new instance as a child.
    ''' </summary>
    Protected _managerType As EProcedureManagerType

    <OfficeAddin.Action("Sep1", "Sep1", OfficeAddin.ActionTypes.Empty)>
    Private sep1 As Object

    <AMAAttribute(1, "Номер_дела", "________________")>
    <OfficeAddin.Action("Номер дела")>
    Protected caseVerdict As Attribute

    <AMAAttribute(17, "Дата_решения", "«__» _____ 20__ г.")>
    <OfficeAddin.Action("Дата вынесения решения/определения")>
    Protected caseVerdictDefinitionDate As Attribute

    <AMAAttribute(62, "Реквизиты_решения", "________________________")>
    <OfficeAddin.Action("Реквизиты решения/определения")>
    Protected caseAppointFoundation As Attribute

    <OfficeAddin.Action("Sep12", "Sep12", OfficeAddin.ActionTypes.Empty)>
    Private sep12 As Object

    <AMAAttribute(73, "Дата_введения", "«__» _____ 20__ г.")>
    <OfficeAddin.Action("Дата введения")>
    Protected BeginDate As Attribute

    <AMAAttribute(636, "Дата_резолютивной_части_с_описанием", "«__» _____ 20__ г.")>
    <OfficeAddin.Action("Дата (резол. части) введения с описанием")>
    Protected TextProcStartResolute As Attribute

    <AMAAttribute(144, "Дата_окончания", "«__» _____ 20__ г.")>
    <OfficeAddin.Action("Дата окончания")>
    Protected EndDate As Attribute

    <AMAAttribute(613, "Дата_окончания_продления", "«__» _____ 20__ г.")>
    <OfficeAddin.Action("Дата окончания/продления")>
    Protected EndContinueDate As Attribute

    <OfficeAddin.Action("Sep2", "Sep2", OfficeAddin.ActionTypes.Empty)>
    Private sep2 As Object

    <AMAAttribute(33, "Ссылка_на_решение_подр", "________________________")>
    <OfficeAddin.Action("Ссылка на решение суда (подробно)")>
    Protected Foundations As Attribute

    <AMAAttribute(846, "Ссылка_на_решение_подр2", "________________________")>
    <OfficeAddin.Action("Ссылка на решение суда (подробно, ио ау)")>
    Protected Foundations2 As Attribute

    <AMAAttribute(519, "Ссылка_на_решение_расш", "________________________")>
    <OfficeAddin.Action("Ссылка на решение суда (расширенная, со СНИЛС)")>
    Protected FoundationFull As Attribute

    <AMAAttribute(847, "Ссылка_на_решение_расш2", "________________________")>
    <OfficeAddin.Action("Ссылка на решение суда (расширенная, со СНИЛС, ио ау)")>
    Protected FoundationFull2 As Attribute

    <AMAAttribute(96, "Ссылка_на_решение_крат", "________________")>
    <OfficeAddin.Action("Ссылка на решение суда (кратко)")>
    Protected BeginFoundation As Attribute

    <AMAAttribute(628, "Ссылка_на_решение_без_рекв", "________________")>
    <OfficeAddin.Action("Ссылка на решение суда (без реквизитов)")>
    Protected FoundationsShort As Attribute

    <AMAAttribute(696, "Ссылка_на_решение_время_заседания", "________________")>
    <OfficeAddin.Action("Ссылка на решение суда (с временем заседания)")>
    Protected FoundationsWithSessionTime As Attribute

    <OfficeAddin.Action("Sep22", "Sep22", OfficeAddin.ActionTypes.Empty)>
    Private sep22 As Object

    <AMAAttribute(72, "Дата_утверждения_АУ", "«__» _____ 20__ г.")>
    <OfficeAddin.Action("Дата утверждения управляющего")>
    Protected managerAppointDate As Attribute

    <AMAAttribute(637, "Дата_резолютивной_части_утверждения_АУ", "«__» _____ 20__ г.")>
    <OfficeAddin.Action("Дата резолютивной части утверждения управляющего")>
    Protected managerAppointResoluteDate As Attribute

    <AMAAttribute(34, "Основание_действий_АУ", "________________________")>
    <OfficeAddin.Action("Основание действий управляющего")>
    Protected managerFoundation As Attribute

    <AMAAttribute(619, "Основание_действий_АУ_сокр", "________________________")>
    <OfficeAddin.Action("Основание действий управляющего (сокр.)")>
    Protected managerFoundationShort As Attribute

    <AMAAttribute(682, "Основание_действий_АУ_тип_документа_род_падеж", "________________________")>
    <OfficeAddin.Action("Тип документа основания действий АУ (род. падеж)")>
    Protected typeManagerFoundationNameGenetive As Attribute

    <AMAAttribute(871, "Основание_утверждения_АУ_с_судом", "________________________")>
    <OfficeAddin.Action("Основание утверждения АУ с судом")>
    Protected procedureAuFoundationWithCourt As Attribute

    <OfficeAddin.Action("Sep3", "Sep3", OfficeAddin.ActionTypes.Empty)>
    Private sep3 As Object

    ''' <summary>
    ''' The insurance and publication children are also appended in the constructor; in
    ''' ParamIdentities publication ids come before insurance ids, the reverse of the field order
    ''' here.
    ''' </summary>
    Protected _insurance As EProcedureInsurance
    Protected _pub As EPublication

    <AMAAttribute(610, "Дата_закрытия_реестра", "__.__.____ г.")>
    <OfficeAddin.Action("Дата закрытия реестра")>
    Protected registryCloseDate As Attribute

    <AMAAttribute(647, "Дата_закрытия_реестра_с_расш", "__.__.____ г.")>
    <OfficeAddin.Action("Дата закрытия реестра с расшифровкой")>
    Protected registryCloseDateWithTexts As Attribute

    <AMAAttribute(616, "Инфо_о_реестре_РИ", "________________________")>
    <OfficeAddin.Action("Информация о реестре кредиторов (РИ)")>
    Protected registryInfoRI As Attribute

    ''' <summary>
    ''' This attribute and cashAssetsTable are the only attributes of this class whose Value is
    ''' assigned in _Eval itself.
    ''' </summary>
    <AMAAttribute(667, "Таблица_распоряжения_субсидиаркой", "________________________")>
    <OfficeAddin.Action("Таблица распоряжения субсидиарной ответственностью")>
    Protected registrySubsidiaryTable As Attribute

    <AMAAttribute(784, "Таблица_инвентаризация_денежных_средств_КМ", "________________________")>
    <OfficeAddin.Action("Таблица инвентаризация денежных средств (КМ)")>
    Protected cashAssetsTable As Attribute

    <OfficeAddin.Action("Sep23", "Sep23", OfficeAddin.ActionTypes.Empty)>
    Private sep23 As Object

    <OfficeAddin.Action("Заявитель")>
    <AMAAttribute(442, "Заявитель", "«__» _____ 20__ г.")>
    Protected managerDeclarant As Attribute

    <AMAAttribute(693, "Дата_принятия_заявления", "__.__.____ г.")>
    <OfficeAddin.Action("Дата принятия заявления")>
    Protected declarationAcceptanceDate As Attribute

    <AMAAttribute(656, "Два_года_до_принятия_заявления", "«__» _____ 20__ г.")>
    <OfficeAddin.Action("Два года до даты принятия заявления")>
    Protected yearBeforeDeclarationDate As Attribute

    <AMAAttribute(625, "Три_года_до_принятия_заявления", "«__» _____ 20__ г.")>
    <OfficeAddin.Action("Три года до даты принятия заявления")>
    Protected declarationDate As Attribute

    <AMAAttribute(681, "Три_года_до_принятия_заявления_только_год", "«__» _____ 20__ г.")>
    <OfficeAddin.Action("Три года до даты принятия заявления (только год)")>
    Protected declarationDateYear As Attribute

    <OfficeAddin.Action("Sep34", "Sep34", OfficeAddin.ActionTypes.Empty)>
    Private sep34 As Object

    <AMAAttribute(632, "Сообщение_в_Коммерсант_о_торгах", "«__» _____ 20__ г.")>
    <OfficeAddin.Action("Сообщение в Коммерсантъ о торгах")>
    Protected messageTrade As Attribute

    <OfficeAddin.Action("Sep33", "Sep33", OfficeAddin.ActionTypes.Empty)>
    Private sep33 As Object

    <AMAAttribute(649, "Сумма_не_погашенных_текущих_требований", "«__» _____ 20__ г.")>
    <OfficeAddin.Action("Сумма не погашенных текущих требований")>
    Protected registryCurrentTotalSum As Attribute

    <AMAAttribute(650, "Сумма_не_погашенных_требований_кредиторов", "«__» _____ 20__ г.")>
    <OfficeAddin.Action("Сумма не погашенных требований кредиторов")>
    Protected registryClaimSum As Attribute

    <AMAAttribute(651, "Общая_сумма_не_погашенных_требований_кредиторов", "«__» _____ 20__ г.")>
    <OfficeAddin.Action("Общая сумма не погашенных требований кредиторов")>
    Protected registryTotalSum As Attribute

    ''' <summary>
    ''' Here and in the next few attributes the blank form is an empty string rather than
    ''' underscores or a date form.
    ''' </summary>
    <AMAAttribute(751, "Ссылка_на_пункт_2_статьи_20.6", "")>
    <OfficeAddin.Action("Ссылка на пункт 2 статьи 20.6")>
    Protected reference_20_6 As Attribute

    <AMAAttribute(752, "Ссылка_на_пункт_2_статьи_20.7", "")>
    <OfficeAddin.Action("Ссылка на пункт 2 статьи 20.7")>
    Protected reference_20_7 As Attribute

    <AMAAttribute(753, "Список_непогашенных_расходов_АУ", "")>
    <OfficeAddin.Action("Список непогашенных расходов АУ")>
    Protected expenses_list_with_text As Attribute

    <AMAAttribute(754, "Доп_текст_о_возмещении_расходов_АУ", "")>
    <OfficeAddin.Action("Доп. текст о возмещении расходов АУ")>
    Protected recovery_addition_text As Attribute

    <AMAAttribute(755, "Фиксированное_вознаграждение_АУ", "____________")>
    <OfficeAddin.Action("Фиксированное вознаграждение АУ")>
    Protected fixed_reward As Attribute

    <AMAAttribute(792, "Причина_продления_срока_процедуры", "____________")>
    <OfficeAddin.Action("Причина продления срока процедуры")>
    Protected procedure_continue_reason As Attribute

    <AMAAttribute(860, "Сумма_на_депозите", "____________")>
    <OfficeAddin.Action("Сумма на депозите")>
    Protected summ_on_deposit As Attribute


    <AMAAttribute(861, "Финансирование_банкротства", "")>
    <OfficeAddin.Action("Финансирование банкротства")>
    Protected bankruptcy_financing As Attribute

    <OfficeAddin.Action("Sep4", "Sep4", OfficeAddin.ActionTypes.Empty)>
    Private sep4 As Object

    <AMAAttribute(873, "Приложения_для_отчета_АУ", "")>
    <OfficeAddin.Action("Приложение для отчета АУ")>
    Protected report_attachment As Attribute

    <AMAAttribute(874, "Дата_отчета_АУ", "__.__.____ г.")>
    <OfficeAddin.Action("Дата отчета АУ")>
    Protected mass_report_au_document_date As Attribute
    ''' <summary>
    ''' This list is kept by hand and nothing ties it to the AMAAttribute ids declared
    ''' above. A new attribute's id has to be added here explicitly. It holds 40 ids;
    ''' ParamIdentities appends the children's ids after them.
    ''' </summary>
    Protected Shared _ParamIdentities As Long() = {443, 289, 317, 318, 319, 327, 1, 73, 62, 17, 144, 636, 613, 33, 96, 628,
                                                   696, 72, 637, 34, 619, 682, 610, 616, 666, 442, 519, 579, 625, 681,
                                                   632, 656, 751, 752, 753, 754, 755, 784, 792, 852}

    ''' <summary>
    ''' The context is cast to DocumentGenerator with CType, so any other context type throws
    ''' InvalidCastException, and a Nothing context fails at ctx.ManProcID. Both tables are built
    ''' and stored before MyBase._Eval, so they are already set when the base evaluation runs.
    ''' </summary>
    Protected Overrides Sub _Eval(context As Object)
        Dim ctx = CType(context, DocumentGenerator)

        ' The second argument is the flag DeptorBO.IsBuilder returns for the current debtor id, so
        ' the subsidiary table is built knowing whether the debtor is a builder.
        Dim subsidiaryReportTable = New SubsidiaryReportTable(ctx.ManProcID, _
            DeptorBO.IsBuilder(ctx.DeptorID, Nothing))
        registrySubsidiaryTable.Value = subsidiaryReportTable.GetTableRegistryCreditorSubsidiary()

        ' Built from the procedure id alone; its GetTable result goes into cashAssetsTable.
        Dim itemListReportTable = New ItemListReportTable(ctx.ManProcID)
        cashAssetsTable.Value = itemListReportTable.GetTable()

        MyBase._Eval(context)
    End Sub

    ''' <summary>
    ''' A new array is built on every read: own ids first, then court, acting-manager, publication and
    ''' insurance ids. Duplicates across these lists are kept, not removed.
    ''' </summary>
    Public Overloads Overrides ReadOnly Property ParamIdentities As Long()
        Get
            ' ArrayList boxes each Long; ToArray(GetType(Long)) builds a typed Long array, so the
            ' DirectCast succeeds. Example: the 40 own ids fill indexes 0 to 39, and the first
            ' court id lands at index 40.
            Dim list As New ArrayList
            list.AddRange(_ParamIdentities)
            list.AddRange(EProcedureCourt._ParamIdentities)
            list.AddRange(EProcedureManagerType._ParamIdentities)
            list.AddRange(EPublication._ParamIdentities)
            list.AddRange(EProcedureInsurance._ParamIdentities)
            Return DirectCast(list.ToArray(GetType(Long)), Long())
        End Get
    End Property

    ''' <summary>
    ''' The children are appended in court, acting-manager, publication, insurance order, which is
    ''' also the order ParamIdentities uses for their ids.
    ''' </summary>
    Public Sub New()
        ' Passes the element name, Group kind and display title to AMAElement; ERegisters follows
        ' the same three-argument pattern.
        MyBase.New("Процедура", ElementKind.Group, "Процедура")
        AppendChild(New EProcedureCourt())
        AppendChild(New EProcedureManagerType())
        AppendChild(New EPublication())
        AppendChild(New EProcedureInsurance())
    End Sub

End Class

''' <summary>
''' Контекст html-кода, передаваемый изнутри
''' </summary>
Public Class CRawHtml
    ''' <summary>
    ''' Plain holder with public fields; ERawHtml reads both when it receives an instance as its
    ''' evaluation context.
    ''' </summary>
    Public style As String
    Public body As String

    Public Sub New(style As String, body As String)
        Me.style = style
        Me.body = body
    End Sub
End Class

''' <summary>
''' Attribute whose value is written into the XML output as markup rather than as escaped text.
''' </summary>
Public Class HtmlAttribute
    Inherits BaseAbstractAttribute

    Public Sub New()
    End Sub

    Public Sub New(name As String, ivalue As String)
        MyBase.New(name, ivalue)
    End Sub

    Public Sub New(name As String, ivalue As String, tag As Object)
        MyBase.New(name, ivalue, tag)
    End Sub

    ''' <summary>
    ''' The element name is the attribute name in lower case, so style becomes a &lt;style&gt;
    ''' element. InnerXml parses Value.ToString() as an XML fragment, so the value must be
    ''' well-formed markup or an XmlException is thrown. A Nothing value throws at ToString before
    ''' that.
    ''' </summary>
    Public Overrides Function ConvertToXmlElement(dom As XmlDocument) As XmlElement
        Dim elem As XmlElement = dom.CreateElement(Name.ToLower())
        elem.InnerXml = Value.ToString()
        Return elem
    End Function
End Class

''' <summary>
''' Элемент для отображения прямого html-кода
''' </summary>
Public Class ERawHtml
    Inherits Element

    ''' <summary>
    ''' Set only during _Eval and only when the context is a CRawHtml; until then both are Nothing.
    ''' </summary>
    Public style As HtmlAttribute
    Public body As HtmlAttribute

    Public Sub New()
        MyBase.New("html", ElementKind.Group, "Прямой html-код")
    End Sub

    ''' <summary>
    ''' The check uses GetType() Is GetType(CRawHtml), an exact type match. A subclass of CRawHtml
    ''' or a Nothing context is therefore ignored, and no attributes are created. Each matching call
    ''' makes two new HtmlAttribute objects and registers them with CreateAttribute.
    ''' </summary>
    Protected Overrides Sub _Eval(context As Object)
        If context IsNot Nothing AndAlso context.GetType() Is GetType(CRawHtml) Then
            style = New HtmlAttribute("style", DirectCast(context, CRawHtml).style)
            body = New HtmlAttribute("body", DirectCast(context, CRawHtml).body)
            MyBase.CreateAttribute(style)
            MyBase.CreateAttribute(body)
        End If
    End Sub

End Class

''' <summary>
''' Groups three register tables; _Eval sets all three itself and does not call MyBase._Eval.
''' </summary>
<OfficeAddin.Action("Реестры", "Реестры")>
Public Class ERegisters
    Inherits AMAElement

    <AMAAttribute(853, "Реестр_исходящих", "________________________")>
    <OfficeAddin.Action("Реестр исходящих")>
    Protected mailoutTable As Attribute

    <AMAAttribute(854, "Реестр_входящих", "________________________")>
    <OfficeAddin.Action("Реестр входящих")>
    Protected mailinTable As Attribute

    <AMAAttribute(855, "Реестр_требований_кредиторов", "________________________")>
    <OfficeAddin.Action("Реестр требований кредиторов")>
    Protected creditorClaimsTable As Attribute
    ''' <summary>
    ''' Friend access lets other code in the assembly read these three ids;
    ''' EProcedure.ParamIdentities does not include them.
    ''' </summary>
    Protected Friend Shared _ParamIdentities As Long() = {853, 854, 855}

    Public Sub New()
        MyBase.New("Реестры", ElementKind.Group, "Реестры")
    End Sub

    ''' <summary>
    ''' Uses the same DocumentGenerator cast as EProcedure._Eval. Each table object is created from
    ''' ManProcID, and its GetTable result is stored straight into the matching attribute.
    ''' </summary>
    Protected Overrides Sub _Eval(context As Object)
        ' Реестры электронных исходящих писем
        Dim ctx = CType(context, DocumentGenerator)

        Dim mailOutReport = New MailOutTable(ctx.ManProcID)
        mailoutTable.Value = mailOutReport.GetTable()

        Dim mailInReport = New MailInTable(ctx.ManProcID)
        mailinTable.Value = mailInReport.GetTable()

        Dim creditorClaimsReport = New CreditorClaimsTable(ctx.ManProcID)
        Me.creditorClaimsTable.Value = creditorClaimsReport.GetTable()
    End Sub
End Class

''' <summary>
''' Контекст построения реестров
''' </summary>
Public Class RegistryBuildingsContext
    ''' <summary>
    ''' Each property here wraps a plain backing field; the constructor fills them from the manager
    ''' procedure row and its own arguments.
    ''' </summary>
    Private procedureIdValue As Guid
    ''' <summary> Идентификатор процедуры </summary>
    Public Property ProcedureId() As Guid
        Get
            Return procedureIdValue
        End Get
        Set(ByVal _procedureid As Guid)
            procedureIdValue = _procedureid
        End Set
    End Property


    Private registryDateValue As Date
    ''' <summary> Дата реестра </summary>
    Public Property RegistryDate() As Date
        Get
            Return registryDateValue
        End Get
        Set(ByVal _registrydate As Date)
            registryDateValue = _registrydate
        End Set
    End Property

    Private closeDateValue As Date
    ''' <summary> Дата закрытия реестра процедуры </summary>
    Public Property CloseDate() As Date
        Get
            Return closeDateValue
        End Get
        Set(ByVal _CloseDate As Date)
            closeDateValue = _CloseDate
        End Set
    End Property

    Private managerNameValue As String
    ''' <summary> Арбитражный управляющий </summary>
    Public Property ManagerName() As String
        Get
            Return managerNameValue
        End Get
        Set(ByVal _managername As String)
            managerNameValue = _managername
        End Set
    End Property

    ''' <summary>
    ''' Starts False, but the constructor always overwrites it with its _isoldholder argument.
    ''' </summary>
    Private isOldHolderValue As Boolean = False
    ''' <summary> Флаг предыдущей версии формирования реестров </summary>
    Public Property IsOldHolder() As Boolean
        Get
            Return isOldHolderValue
        End Get
        Set(ByVal _isoldholder As Boolean)
            isOldHolderValue = _isoldholder
        End Set
    End Property

    Private oldHolderNameValue As String
    ''' <summary> Предыдущий арбитражный управляющий (сменившийся) </summary>
    Public Property OldHolderName() As String
        Get
            Return oldHolderNameValue
        End Get
        Set(ByVal _oldholdername As String)
            oldHolderNameValue = _oldholdername
        End Set
    End Property

    ''' <summary>
    ''' The facade is created last in the constructor and receives the procedure id, registry date
    ''' and creditor id.
    ''' </summary>
    Private registryValue As RegistryBuildingsFacade
    Public Property Registry() As RegistryBuildingsFacade
        Get
            Return registryValue
        End Get
        Set(value As RegistryBuildingsFacade)
            registryValue = value
        End Set
    End Property

    ''' <summary>
    ''' Written only by SetCreditorParams; Guid.Empty means no single creditor, which is what
    ''' IsExtract tests.
    ''' </summary>
    Private creditorId As Guid
    ''' <summary>
    ''' Stays String.Empty when no creditor is given, because SetCreditorParams sets the name only
    ''' when IsExtract is True.
    ''' </summary>
    Private creditorNameValue As String = String.Empty
    Public Property CreditorName() As String
        Get
            Return creditorNameValue
        End Get
        Set(value As String)
            creditorNameValue = value
        End Set
    End Property
    ''' <summary>
    ''' True when a non-empty credId was passed to the constructor; with the optional argument
    ''' omitted, creditorId is Guid.Empty and this returns False.
    ''' </summary>
    Public ReadOnly Property IsExtract() As Boolean
        Get
            Return creditorId <> Guid.Empty
        End Get
    End Property


    ''' <summary>
    ''' The optional credId default of Nothing becomes Guid.Empty for a Guid, so omitting it leaves
    ''' IsExtract False.
    ''' </summary>
    Public Sub New(ByVal manProcId As Guid, ByVal regdate As Date, ByVal _isoldholder As Boolean, ByVal oldholder As String, Optional ByVal credId As Guid = Nothing)

        ' Takes the first ManagerProcedure row for manProcId; if the lookup returns no rows,
        ' indexing row 0 throws.
        Dim manProcRow = ManagerProcedureBO.GetByManProcId(manProcId).ManagerProcedure(0)
        ProcedureId = manProcRow.procedure_id
        RegistryDate = regdate
        ' The close date is derived from that row by ManagerProcedureBO, not passed in.
        CloseDate = ManagerProcedureBO.GetRegistryDateClosed(manProcRow)
        OldHolderName = oldholder
        IsOldHolder = _isoldholder
        ' The manager name is joined from the first, middle and last name fields of the same row.
        ManagerName = StringUtils.FullName(manProcRow.m_firstname, manProcRow.m_middlename, manProcRow.m_lastname)

        ' Must run before the facade is created. The facade receives creditorId, which is still
        ' Guid.Empty before this call, so reversing the order would pass no creditor.
        SetCreditorParams(credId)

        ' Uses the RegistryDate property, which already holds regdate; the last argument is passed
        ' as Nothing.
        Registry = New RegistryBuildingsFacade(manProcId, RegistryDate, creditorId, Nothing)
    End Sub

    Private Sub SetCreditorParams(ByVal credId As Guid)
        creditorId = credId
        ' ContactBO.GetContactName is called only for a non-empty id, so the name lookup is
        ' skipped when no creditor was given.
        If IsExtract Then CreditorName = ContactBO.GetContactName(creditorId, False, True)
    End Sub
End Class

#End Region
