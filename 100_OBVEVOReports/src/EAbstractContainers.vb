' Declares the report elements that map named template placeholders, each given a blank default
' text by its attributes, to numeric parameter identities for documents, counterparties, creditors
' and debitors. A class lists its identities in a shared _ParamIdentities array, which
' ParamIdentities returns. The identity of a field comes either from the first AMAAttribute
' argument or from a Tag assigned in the constructor. EDocumentInfo and its nested header element
' override _Eval to fill values from the generator passed as context, then hand control to the
' base evaluation. EDocumentInfo and EDebitor attach one child element each in their constructors,
' and EDocumentInfo merges its child's identities into its own list.
Imports OBVEVO.Reports.CS.ReportLib

''' <summary>
''' Abstract base for insurance elements: two placeholders declared with ElementAttribute rather
''' than AMAAttribute, and construction arguments passed straight to AMAElement.
''' </summary>
Public MustInherit Class EInsurance
    Inherits AMAElement

    <ElementAttribute("Страховщик", "________")>
    <OfficeAddin.Action("Страховщик")>
    Protected insurer As Attribute
    <ElementAttribute("Реквизиты", "________")>
    <OfficeAddin.Action("Реквизиты")>
    Protected requisities As Attribute

    Sub New(name As String, kind As ElementKind, desc As String)
        MyBase.New(name, kind, desc)
    End Sub

    ''' <summary>
    ''' Adds nothing to the base evaluation, so subclasses inherit AMAElement behaviour unchanged.
    ''' </summary>
    Protected Overrides Sub _Eval(context As Object)
        MyBase._Eval(context)
    End Sub

End Class

''' <summary>
''' Mandatory document details: number, dates, logo and the standard header, plus a nested
''' court-header child element created in the constructor.
''' </summary>
<OfficeAddin.Action("Документ", "Документ")>
Public Class EDocumentInfo
    Inherits AMAElement

    ''' <summary> Номер </summary>
    ''' <remarks> Название должно совпадать с тегом </remarks>
    <AMAAttribute(548, "Номер", "____")>
    <OfficeAddin.Action("Исходящий номер")>
    Public number As Attribute

    ''' <summary> Дата создания документа </summary>
    ''' <remarks> Название должно совпадать с тегом </remarks>
    <AMAAttribute(161, "Дата", "«__» _____ 20__ г.")>
    <OfficeAddin.Action("Дата создания")>
    Public docDate As Attribute

    ''' <summary> Дата создания документа сокращенно </summary>
    ''' <remarks> Название должно совпадать с тегом </remarks>
    <AMAAttribute(640, "Дата_сокр.", "«__» _____ 20__ г.")>
    <OfficeAddin.Action("Дата создания (сокр.)")>
    Public shortDocDate As Attribute

    ''' <summary> Логотип организации </summary>
    <AMAAttribute(0, "Логотип", "")>
    <OfficeAddin.Action("Логотип")>
    Public newlogo As Attribute

    ''' <summary> Стандартный заголовок документа (в деле о банкротстве или без примечаний) </summary>
    ''' <remarks> Название должно совпадать с тегом </remarks>
    <AMAAttribute(551, "Шапка", "")>
    <OfficeAddin.Action("Заголовок документа")>
    Public headerDocument As Attribute


    ''' <summary>
    ''' Returned together with the nested element's list by ParamIdentities, not on its own.
    ''' </summary>
    Protected Shared _ParamIdentities As Long() = {548, 161, 163, 409, 551}

    ''' <summary>
    ''' Fills the logo and header from the manager's header record, and only then runs base
    ''' evaluation.
    ''' </summary>
    Protected Overrides Sub _Eval(context As Object)
        ' The context must be a BaseGenerator or the cast throws; row 0 of Header is read below
        ' without a count check, so the lookup must return at least one row.
        Dim _headerDS = OBVEVO.Data.BO.HeaderBO.GetByID(CType(context, BaseGenerator).ManagerID)

        ' AndAlso stops the logo_image read when the column is null, since a typed row's null
        ' column accessor throws; an empty byte array also leaves newlogo untouched.
        If Not _headerDS.Header(0).Islogo_imageNull AndAlso _headerDS.Header(0).logo_image.Length > 0 Then
            ' The stream is left open because a GDI+ image loaded from a stream needs that stream
            ' for its whole lifetime.
            Dim ms As New IO.MemoryStream(_headerDS.Header(0).logo_image)
            ' Throws ArgumentException if the bytes are not a recognisable image format.
            Dim logo As Drawing.Bitmap = Drawing.Image.FromStream(ms)
            newlogo.Value = logo
        End If

        ' Same object as the context cast above, held under the generator type for the
        ' data-manager calls.
        Dim dg As BaseGenerator = context
        Dim documentId = _headerDS.Header(0).document_id
        ' With no linked document (Guid.Empty) the header query is skipped and headerDocument
        ' keeps whatever value it already had.
        If documentId <> Guid.Empty Then
            Dim anonym = OBVEVO.Data.BO.HeaderBO.GetTableByDocumentId(documentId, dg.GetDataManager(documentId), dg.GetFirstManagerProcedureRow)
            ' A Nothing result becomes an empty string, so the placeholder is cleared rather than
            ' left at its default.
            headerDocument.Value = If(anonym, String.Empty)
        End If

        MyBase._Eval(context)
    End Sub

    ''' <summary>
    ''' Court-style document header, evaluated against a DocumentGenerator context rather than the
    ''' BaseGenerator used by its parent.
    ''' </summary>
    <OfficeAddin.Action("Шапка документа", "Шапка_документа")>
    Public Class EHeaderDocumentInCourt
        Inherits AMAElement

        Sub New()
            MyBase.New("Шапка_документа", ElementKind.Simple, "Шапка документа")
        End Sub

        ''' <summary> Шапка </summary>
        ''' <remarks> Название должно совпадать с тегом </remarks>
        <AMAAttribute(785, "Стандартная", "")>
        <OfficeAddin.Action("Стандартная")>
        Public headerDocumentInCourt As Attribute

        ''' <summary> Перечень получателей </summary>
        ''' <remarks> Название должно совпадать с тегом </remarks>
        <AMAAttribute(741, "Получатели", "________________")>
        <OfficeAddin.Action("С получателями")>
        Protected recipientDocument As Attribute

        ''' <summary>
        ''' Protected Friend so that the enclosing EDocumentInfo can merge these identities into its
        ''' own list.
        ''' </summary>
        Protected Friend Shared _ParamIdentities As Long() = {785, 741}

        ''' <summary>
        ''' Only headerDocumentInCourt is computed here; recipientDocument gets no value in this
        ''' method.
        ''' </summary>
        Protected Overrides Sub _Eval(context As Object)
            Dim headerGen = CType(context, DocumentGenerator)
            ' The header is built from five identifiers of the current generation:
            ' manager-procedure, manager, debtor, procedure and document.
            Dim header As New HeaderCourtDocument(headerGen.ManProcID, headerGen.ManagerID, headerGen.DeptorID, headerGen.ProcedureID, headerGen.DocumentID)
            ' Takes the bold variant of the standard header.
            headerDocumentInCourt.Value = header.GetStandardHeaderForDocumentInBold()

            MyBase._Eval(context)
        End Sub
    End Class


    ''' <summary> Информация о контейнере </summary>
    Protected _headerDocumentInCourt As EHeaderDocumentInCourt = Nothing

    ''' <summary>
    ''' Builds a new merged array on every call: the parent's identities first, then the child's,
    ''' e.g. {548,161,163,409,551} plus {785,741} gives seven values in that order.
    ''' </summary>
    Public Overrides ReadOnly Property ParamIdentities() As Long()
        Get
            ' ArrayList holds boxed values; ToArray with GetType(Long) unboxes them back into a
            ' typed Long array.
            Dim al As New ArrayList
            al.AddRange(_ParamIdentities)
            al.AddRange(EHeaderDocumentInCourt._ParamIdentities)
            Return CType(al.ToArray(GetType(Long)), Long())
        End Get
    End Property

    ''' <summary>
    ''' Registers the court-header element as a child, so it is part of this element's tree without
    ''' being assigned to _headerDocumentInCourt.
    ''' </summary>
    Public Sub New()
        MyBase.New("Документ", ElementKind.Table, "Обязательные реквизиты документа")
        MyBase.AppendChild(New EHeaderDocumentInCourt)
    End Sub
End Class

''' <summary>
''' Shared shape for counterparties described by name, genitive name and address; the first
''' AMAAttribute argument is 0 here, and each subclass gives these fields its own identity through
''' Tag.
''' </summary>
Public MustInherit Class EContact
    Inherits AMAElement

    <AMAAttribute(0, "Имя", "________________")>
    <OfficeAddin.Action("Имя")>
    Protected shortName As Attribute

    <AMAAttribute(0, "Имя.Род", "________________")>
    <OfficeAddin.Action("Имя (род. падеж)")>
    Protected shortNameRP As Attribute

    <AMAAttribute(0, "Адрес", "________________")>
    <OfficeAddin.Action("Адрес")>
    Protected address As Attribute

    Sub New(name As String, kind As ElementKind, desc As String)
        MyBase.New(name, kind, desc)
    End Sub
End Class

''' <summary>
''' Tax-inspection counterparty: adds a code placeholder to the inherited name and address fields.
''' </summary>
<OfficeAddin.Action("Налоговая инспекция", "ИФНС")>
Public Class ETax
    Inherits EContact

    <AMAAttribute(0, "Код", "________________")>
    <OfficeAddin.Action("Код")>
    Protected code As Attribute

    ''' <summary>
    ''' Same four identities, in the same order, as the Tag assignments in the constructor below.
    ''' </summary>
    Protected Friend Shared _ParamIdentities As Long() = {57, 58, 429, 410}

    Public Overrides ReadOnly Property ParamIdentities() As Long()
        Get
            Return _ParamIdentities
        End Get
    End Property

    ''' <summary>
    ''' The Tag assignments depend on the inherited attribute fields being usable as soon as
    ''' MyBase.New returns.
    ''' </summary>
    Public Sub New()
        MyBase.New("ИФНС", ElementKind.Table, "Контрагент-ИФНС")
        shortName.Tag = 57
        address.Tag = 58
        shortNameRP.Tag = 429
        code.Tag = 410
    End Sub
End Class

''' <summary>
''' Court counterparty; reuses the inherited fields with court-specific identities.
''' </summary>
<OfficeAddin.Action("Cуд", "Суд")>
Public Class ECourt
    Inherits EContact

    ''' <summary>
    ''' Matches the three Tags set in the constructor: name, address, genitive name.
    ''' </summary>
    Protected Friend Shared _ParamIdentities As Long() = {397, 398, 430}

    Public Overrides ReadOnly Property ParamIdentities() As Long()
        Get
            Return _ParamIdentities
        End Get
    End Property

    Public Sub New()
        MyBase.New("Суд", ElementKind.Table, "Контрагент-Суд")
        shortName.Tag = 397
        address.Tag = 398
        shortNameRP.Tag = 430
    End Sub
End Class

''' <summary>
''' Bank counterparty declared directly on AMAElement: its identities come from the nonzero
''' AMAAttribute arguments, and its constructor sets no Tags.
''' </summary>
<OfficeAddin.Action("Банк", "Банк")>
Public Class EBank
    Inherits AMAElement

    <AMAAttribute(23, "Имя", "________________")>
    <OfficeAddin.Action("Имя")>
    Protected shortName As Attribute
    <AMAAttribute(431, "Имя.Род", "________________")>
    <OfficeAddin.Action("Имя (род. падеж)")>
    Protected shortNameRP As Attribute
    <AMAAttribute(3, "Адрес", "________________")>
    <OfficeAddin.Action("Адрес")>
    Protected address As Attribute
    <AMAAttribute(857, "Почтовый_адрес", "________________")>
    <OfficeAddin.Action("Почтовый адрес")>
    Protected postalAddress As Attribute

    ''' <summary>
    ''' Holds the same four numbers given in the field attributes above, including the postal
    ''' address.
    ''' </summary>
    Protected Friend Shared _ParamIdentities As Long() = {23, 3, 431, 857}

    ''' <summary>
    ''' Has no ParamIdentities override, so this list is reachable only through the Protected Friend
    ''' field.
    ''' </summary>
    Public Sub New()
        MyBase.New("Банк", ElementKind.Table, "Контрагент-Банк")
    End Sub
End Class

''' <summary>
''' Print-media counterparty, built on the same pattern as ECourt.
''' </summary>
<OfficeAddin.Action("Печатный орган", "Газета")>
Public Class ENewsPaper
    Inherits EContact

    ''' <summary>
    ''' Matches the Tags set in the constructor: name 24, address 5, genitive name 432.
    ''' </summary>
    Protected Friend Shared _ParamIdentities As Long() = {24, 5, 432}

    Public Overrides ReadOnly Property ParamIdentities() As Long()
        Get
            Return _ParamIdentities
        End Get
    End Property

    Public Sub New()
        MyBase.New("Газета", ElementKind.Table, "Контрагент-Печатный орган")
        shortName.Tag = 24
        address.Tag = 5
        shortNameRP.Tag = 432
    End Sub
End Class

''' <summary>
''' Counterparty of arbitrary type, using the EContact fields with their own identity set.
''' </summary>
<OfficeAddin.Action("Организация", "Организация")>
Public Class EOrganization
    Inherits EContact

    ''' <summary>
    ''' The order name, address, genitive name follows the constructor's Tag assignments.
    ''' </summary>
    Protected Friend Shared _ParamIdentities As Long() = {411, 412, 433}

    Public Overrides ReadOnly Property ParamIdentities() As Long()
        Get
            Return _ParamIdentities
        End Get
    End Property

    Public Sub New()
        MyBase.New("Организация", ElementKind.Table, "Контрагент произвольного типа")
        shortName.Tag = 411
        address.Tag = 412
        shortNameRP.Tag = 433
    End Sub
End Class

''' <summary>
''' Fiscal-authority counterparty on the EContact pattern.
''' </summary>
<OfficeAddin.Action("Фискальный орган", "Фискальный_орган")>
Public Class EOther
    Inherits EContact

    ''' <summary>
    ''' Name 139, address 138, genitive name 434, as assigned in the constructor.
    ''' </summary>
    Protected Friend Shared _ParamIdentities As Long() = {139, 138, 434}

    Public Overrides ReadOnly Property ParamIdentities() As Long()
        Get
            Return _ParamIdentities
        End Get
    End Property

    Public Sub New()
        MyBase.New("Фискальный_орган", ElementKind.Table, "Контрагент-Фискальный орган")
        shortName.Tag = 139
        address.Tag = 138
        shortNameRP.Tag = 434
    End Sub
End Class

''' <summary>
''' Authorised-body counterparty on the EContact pattern.
''' </summary>
<OfficeAddin.Action("Уполномоченный орган", "Уполномоченный_орган")>
Public Class ECommissioner
    Inherits EContact

    ''' <summary>
    ''' Name 30, address 12, genitive name 435, matching the constructor.
    ''' </summary>
    Protected Friend Shared _ParamIdentities As Long() = {30, 12, 435}

    Public Overrides ReadOnly Property ParamIdentities() As Long()
        Get
            Return _ParamIdentities
        End Get
    End Property

    Public Sub New()
        MyBase.New("Уполномоченный_орган", ElementKind.Table, "Контрагент-Уполномоченный орган")
        shortName.Tag = 30
        address.Tag = 12
        shortNameRP.Tag = 435
    End Sub
End Class

''' <summary>
''' Self-regulatory-organisation counterparty on the EContact pattern.
''' </summary>
<OfficeAddin.Action("Саморегулируемая организация", "СРО")>
Public Class ESelfControl
    Inherits EContact

    ''' <summary>
    ''' Name 163, address 164, genitive name 436, matching the constructor.
    ''' </summary>
    Protected Friend Shared _ParamIdentities As Long() = {163, 164, 436}

    Public Overrides ReadOnly Property ParamIdentities() As Long()
        Get
            Return _ParamIdentities
        End Get
    End Property

    Public Sub New()
        MyBase.New("СРО", ElementKind.Table, "Контрагент-Саморегулируемая организация")
        shortName.Tag = 163
        address.Tag = 164
        shortNameRP.Tag = 436
    End Sub
End Class

''' <summary>
''' Creditor element with name forms, address, a dative creditor-or-director placeholder and the
''' creditor's claims list, identified through Tags.
''' </summary>
<OfficeAddin.Action("Кредитор", "Кредитор")>
Public Class ECreditor
    Inherits AMAElement

    <AMAAttribute(0, "Имя", "________________")>
    <OfficeAddin.Action("Имя")>
    Protected shortName As Attribute
    <AMAAttribute(0, "Имя.Род", "________________")>
    <OfficeAddin.Action("Имя (род. падеж)")>
    Protected shortNameRP As Attribute
    <AMAAttribute(0, "Кредитор_или_руководитель.Дат", "________________")>
    <OfficeAddin.Action("Кредитор/руководитель кредитора (дат. падеж)")>
    Protected directorOfCreditorDP As Attribute
    <AMAAttribute(0, "Адрес", "________________")>
    <OfficeAddin.Action("Адрес")>
    Protected address As Attribute

    ''' <summary> 
    ''' Список требований 
    ''' </summary>
    <AMAAttribute(0, "Список_требований_кредитора", "________________")>
    <OfficeAddin.Action("Список требований кредитора")>
    Protected creditorClaims As Attribute

    ''' <summary>
    ''' Declared above the shared field, but shared initialisers run before any instance exists, so
    ''' the getter never sees Nothing.
    ''' </summary>
    Public Overrides ReadOnly Property ParamIdentities As Long()
        Get
            Return _ParamIdentities
        End Get
    End Property

    ''' <summary>
    ''' Five identities in the order the constructor assigns Tags: name, genitive name, dative
    ''' director, address, claims.
    ''' </summary>
    Protected Friend Shared _ParamIdentities As Long() = {156, 627, 634, 157, 718}

    Public Sub New()
        MyBase.New("Кредитор", ElementKind.Table, "Кредитор")
        shortName.Tag = 156
        shortNameRP.Tag = 627
        directorOfCreditorDP.Tag = 634
        address.Tag = 157
        creditorClaims.Tag = 718
    End Sub

End Class

''' <summary>
''' Basis document of a debitor claim: type in four case forms, number and date; created as the
''' child of each EDebitor.
''' </summary>
<OfficeAddin.Action("Документ", "Документ")>
Public Class EDebitorDocument
    Inherits AMAElement

    <AMAAttribute(0, "Тип_документа", "________________________")>
    <OfficeAddin.Action("Тип документа")>
    Protected documentReason As Attribute
    <AMAAttribute(0, "Тип_документа_род", "________________________")>
    <OfficeAddin.Action("Тип документа (р. п.)")>
    Protected documentReasonRod As Attribute
    <AMAAttribute(0, "Тип_документа_твор", "________________________")>
    <OfficeAddin.Action("Тип документа (тв. п.)")>
    Protected documentReasonTvor As Attribute
    <AMAAttribute(0, "Тип_документа_дат", "________________________")>
    <OfficeAddin.Action("Тип документа (дат. п.)")>
    Protected documentReasonDat As Attribute
    <AMAAttribute(0, "Номер_документа", "____________")>
    <OfficeAddin.Action("Номер документа")>
    Protected numberReason As Attribute
    <AMAAttribute(0, "Дата_документа", "__.__.____ г.")>
    <OfficeAddin.Action("Дата документа")>
    Protected dateReason As Attribute

    ''' <summary>
    ''' Used as the identity list for this child; EDebitor's ParamIdentities does not include it.
    ''' </summary>
    Protected Friend Shared _ParamIdentities As Long() = {725, 731, 704, 709, 706, 706}

    ''' <summary>
    ''' Built as a Simple element, unlike the Table-kind counterparties in this file.
    ''' </summary>
    Public Sub New()
        MyBase.New("Документ", ElementKind.Simple, "Документ")
        documentReason.Tag = 725
        documentReasonRod.Tag = 731
        documentReasonTvor.Tag = 704
        documentReasonDat.Tag = 709
        numberReason.Tag = 705
        dateReason.Tag = 706
    End Sub

End Class

''' <summary>
''' Debitor element: name in five case forms, registration numbers, address, debt amounts, and the
''' claim, court and enforcement-proceeding details.
''' </summary>
<OfficeAddin.Action("Дебитор", "Дебитор")>
Public Class EDebitor
    Inherits AMAElement

    <AMAAttribute(0, "Имя", "________________")>
    <OfficeAddin.Action("Имя")>
    Protected shortName As Attribute
    <AMAAttribute(0, "Имя_род", "________________")>
    <OfficeAddin.Action("Имя (р. п.)")>
    Protected shortNameRod As Attribute
    <AMAAttribute(0, "Имя_твор", "________________")>
    <OfficeAddin.Action("Имя (тв. п.)")>
    Protected shortNameTvor As Attribute
    <AMAAttribute(0, "Имя_вин", "________________")>
    <OfficeAddin.Action("Имя (в. п.)")>
    Protected shortNameVin As Attribute
    <AMAAttribute(0, "Имя_дат", "________________")>
    <OfficeAddin.Action("Имя (дат. п.)")>
    Protected shortNameDat As Attribute
    <AMAAttribute(0, "ИНН", "________________")>
    <OfficeAddin.Action("ИНН")>
    Protected inn As Attribute
    <AMAAttribute(0, "ОГРН", "________________")>
    <OfficeAddin.Action("ОГРН")>
    Protected ogrn As Attribute
    ''' <summary> Юридический адрес </summary>
    <AMAAttribute(0, "Адрес", "________________")>
    <OfficeAddin.Action("Адрес")>
    Protected address As Attribute

    ''' <summary> Сумма задолженности</summary>
    ''' <remarks> Название должно совпадать с тегом </remarks>
    <AMAAttribute(0, "Задолженность", "")>
    <OfficeAddin.Action("Задолженность")>
    Protected sum As Attribute
    <AMAAttribute(0, "Задолженность_текущая", "")>
    <OfficeAddin.Action("Задолженность текущая")>
    Protected sum_current As Attribute

    ''' <summary>
    ''' Stays Nothing here; the document element created in the constructor is attached through
    ''' AppendChild instead.
    ''' </summary>
    Protected _debitorDoc As EDebitorDocument = Nothing
    '721
    <AMAAttribute(0, "Дата_направления_претензии", "__.__.____ г.")>
    <OfficeAddin.Action("Дата направления претензии")>
    Protected pretenzionDate As Attribute
    '732
    <AMAAttribute(0, "Дата_судебного_иска", "__.__.____ г.")>
    <OfficeAddin.Action("Дата судебного иска")>
    Protected dateOfAction As Attribute
    '722
    <AMAAttribute(0, "Серия_номер_исполнительного_листа", "________________________")>
    <OfficeAddin.Action("Серия и номер исполнительного листа")>
    Protected seriaAndNumberExecutiveDoc As Attribute
    '723
    <AMAAttribute(0, "Дата_исполнительного_листа", "__.__.____ г.")>
    <OfficeAddin.Action("Дата исполнительного листа")>
    Protected dateExecutiveDoc As Attribute
    '724
    <AMAAttribute(0, "Номер_дела_о_банкротств", "____________")>
    <OfficeAddin.Action("Номер дела о банкротстве")>
    Protected caseNumber As Attribute
    '726
    <AMAAttribute(0, "Номер_дела_о_взыскании", "____________")>
    <OfficeAddin.Action("Номер дела о взыскании")>
    Protected collectionCaseNumber As Attribute
    '727
    <AMAAttribute(0, "Суд_дела_о_взыскании", "________________________")>
    <OfficeAddin.Action("Суд дела о взыскании")>
    Protected collectionCaseCourt As Attribute
    '733
    <AMAAttribute(0, "Суд_дела_о_взыскании_твор", "________________________")>
    <OfficeAddin.Action("Суд дела о взыскании (тв. п.)")>
    Protected collectionCaseCourtTvor As Attribute
    '734
    <AMAAttribute(0, "Суд_дела_о_взыскании_род", "________________________")>
    <OfficeAddin.Action("Суд дела о взыскании (р. п.)")>
    Protected collectionCaseCourtRod As Attribute

    <AMAAttribute(0, "ФИО_судебного_пристава-исполнителя", "________________________")>
    <OfficeAddin.Action("ФИО судебного пристава-исполнителя")>
    Protected fioOfBailiff As Attribute
    <AMAAttribute(0, "ФИО_судебного_пристава-исполнителя_род", "________________________")>
    <OfficeAddin.Action("ФИО судебного пристава-исполнителя (р. п.)")>
    Protected fioOfBailiffRod As Attribute
    <AMAAttribute(0, "ФИО_судебного_пристава-исполнителя_дат", "________________________")>
    <OfficeAddin.Action("ФИО судебного пристава-исполнителя (д. п.)")>
    Protected fioOfBailiffDat As Attribute
    <AMAAttribute(0, "Номер_исполнительного_производства", "________________________")>
    <OfficeAddin.Action("Номер исполнительного производства")>
    Protected enforcementProceedingsNumber As Attribute
    <AMAAttribute(0, "Дата_исполнительного_производства", "__.__.____ г.")>
    <OfficeAddin.Action("Дата исполнительного производства")>
    Protected dateOfEnforcementProceedings As Attribute

    ''' <summary>
    ''' Twenty-four identities, one per Tag set in the constructor, in the same order: ten for name,
    ''' registration, address and sums, nine for claim and court data, five for bailiff and
    ''' proceedings.
    ''' </summary>
    Protected Friend Shared _ParamIdentities As Long() = {87, 719, 707, 737, 720, 728, 729, 85, 86, 730, 721, 732, 722, 723,
                                                724, 726, 727, 733, 734, 776, 777, 778, 779, 780}

    ''' <summary>
    ''' Returns only this element's own list; the child document's identities are not merged in,
    ''' unlike EDocumentInfo.
    ''' </summary>
    Public Overrides ReadOnly Property ParamIdentities() As Long()
        Get
            Return _ParamIdentities
        End Get
    End Property

    ''' <summary>
    ''' Each field's Tag is its parameter identity; the order here is the same as in
    ''' _ParamIdentities.
    ''' </summary>
    Public Sub New()
        MyBase.New("Дебитор", ElementKind.Table, "Дебитор")
        shortName.Tag = 87
        shortNameRod.Tag = 719
        shortNameTvor.Tag = 707
        shortNameVin.Tag = 737
        shortNameDat.Tag = 720
        inn.Tag = 728
        ogrn.Tag = 729
        address.Tag = 85
        sum.Tag = 86
        sum_current.Tag = 730
        ' The child is attached between the sum Tags and the claim Tags; it does not change any of
        ' this element's Tag values.
        MyBase.AppendChild(New EDebitorDocument)
        pretenzionDate.Tag = 721
        dateOfAction.Tag = 732
        seriaAndNumberExecutiveDoc.Tag = 722
        dateExecutiveDoc.Tag = 723
        caseNumber.Tag = 724
        collectionCaseNumber.Tag = 726
        collectionCaseCourt.Tag = 727
        collectionCaseCourtTvor.Tag = 733
        collectionCaseCourtRod.Tag = 734

        ' Bailiff name forms and enforcement-proceeding fields take the consecutive identities 776
        ' to 780.
        fioOfBailiff.Tag = 776
        fioOfBailiffRod.Tag = 777
        fioOfBailiffDat.Tag = 778
        enforcementProceedingsNumber.Tag = 779
        dateOfEnforcementProceedings.Tag = 780
    End Sub

End Class
