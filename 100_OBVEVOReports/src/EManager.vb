' Builds the report blocks that describe the manager. EManager is a composite block: its
' constructor appends six child blocks for passport, bank details, SRO membership, insurance,
' registered address and home address. Each block declares Attribute fields, each tagged with a
' numeric id by AMAAttribute and exposed as an add-in action by OfficeAddin.Action. Every _Eval
' here casts its context to DocumentGenerator, so callers must pass one. The passport block copies
' columns from the manager row found by ManagerID. EManager fills its info table and signature
' image, then hands over to the base evaluation. EManager.ParamIdentities gathers the id arrays of
' all seven classes into one list.
Imports System.Drawing
Imports System.IO
Imports OBVEVO.Data
Imports OBVEVO.Reports.CS
Imports OBVEVO.Reports.CS.ReportLib
Imports Attribute = OBVEVO.Reports.CS.ReportLib.Attribute

''' <summary>
''' Passport block, filled directly from the manager record rather than through the base evaluation.
''' </summary>
<OfficeAddin.Action("Паспортные данные", "Паспорт")>
Public Class EManagerPassport
    Inherits AMAElement

    <OfficeAddin.Action("Серия паспорта")>
    <AMAAttribute(63, "Серия", "____")>
    Protected passportSeries As Attribute

    <OfficeAddin.Action("Номер паспорта")>
    <AMAAttribute(64, "Номер", "________")>
    Protected passportNumber As Attribute

    <OfficeAddin.Action("Орган выдачи паспорта")>
    <AMAAttribute(65, "Выдан", "________________")>
    Protected passportGiven As Attribute

    <OfficeAddin.Action("Код подразделения")>
    <AMAAttribute(878, "Код_подразделения", "______")>
    Protected passportCode As Attribute

    <OfficeAddin.Action("Дата выдачи")>
    <AMAAttribute(879, "Дата_выдачи", "__.__.____ г.")>
    Protected passportDate As Attribute

    ''' <summary>
    ''' Looks up the manager with ManagerBO.GetById using the generator's ManagerID and keeps only
    ''' the first row. If there is no row, all five attributes are left as they were. The date is
    ''' rendered with ToShortDateString, so its format follows the current culture.
    ''' </summary>
    Protected Overrides Sub _Eval(ByVal context As Object)
        Dim manager As ManagerDS.ManagerRow = Data.BO.ManagerBO.GetById(CType(context, DocumentGenerator).ManagerID).Manager.FirstOrDefault()
        If manager IsNot Nothing Then
            ' Each column is read only after its Is...Null check, because typed DataSet row
            ' properties throw when the underlying value is DBNull. A null column simply leaves
            ' that attribute untouched.
            If Not manager.Ispassport_seriesNull Then passportSeries.Value = manager.passport_series
            If Not manager.Ispassport_numberNull Then passportNumber.Value = manager.passport_number
            If Not manager.Ispassport_givenNull Then passportGiven.Value = manager.passport_given
            If Not manager.Ispassport_codeNull Then passportCode.Value = manager.passport_code
            If Not manager.Ispassport_dateNull Then passportDate.Value = manager.passport_date.ToShortDateString()
        End If
    End Sub

    Public Sub New()
        MyBase.New("Паспорт", ReportLib.ElementKind.Block, "Паспортные данные АУ")
    End Sub

    ''' <summary>
    ''' Mirrors the AMAAttribute ids declared above. It is Protected Friend Shared so that
    ''' EManager.ParamIdentities can read it without an instance.
    ''' </summary>
    Protected Friend Shared _ParamIdentities() As Long = New Long() {63, 64, 65, 878, 879}
End Class

''' <summary>
''' Declares no _Eval of its own, so its attributes are evaluated by the inherited AMAElement logic.
''' </summary>
<OfficeAddin.Action("Сведения о членстве в СРО", "Сро")>
Public Class EManagerSRO
    Inherits AMAElement

    <OfficeAddin.Action("Наименование")>
    <AMAAttribute(286, "Наименование", "________")>
    Protected fullName As Attribute

    <OfficeAddin.Action("Сокращенное наименование/полное в р.п.")>
    <AMAAttribute(622, "Сокр_наименование", "________")>
    Protected shortName As Attribute

    <OfficeAddin.Action("Адрес")>
    <AMAAttribute(287, "Адрес", "________")>
    Protected address As Attribute

    <OfficeAddin.Action("Регистрационные сведения")>
    <AMAAttribute(288, "Регистрационные_сведения", "________________")>
    Protected requisities As Attribute

    <OfficeAddin.Action("ИНН")>
    <AMAAttribute(517, "ИНН", "________")>
    Protected inn As Attribute

    <OfficeAddin.Action("ОГРН")>
    <AMAAttribute(518, "ОГРН", "________")>
    Protected ogrn As Attribute


    Public Sub New()
        MyBase.New("Сро", ReportLib.ElementKind.Block, "Сведения о членстве АУ в СРО")
    End Sub

    ''' <summary>
    ''' Ids appear in field declaration order, which is not numeric order.
    ''' </summary>
    Protected Friend Shared _ParamIdentities() As Long = New Long() {286, 622, 287, 288, 517, 518}
End Class

<OfficeAddin.Action("Договор страхования", "Страховка")>
Public Class EManagerInsurance
    Inherits EInsurance

    Public Sub New()
        MyBase.New("Страховка", ReportLib.ElementKind.Block, "Договор страхования ответственности АУ")
        ' The tags are assigned after the EInsurance constructor has run, so each insurance
        ' subclass picks its own ids for the shared insurer and requisities fields. The same two
        ' ids are repeated in _ParamIdentities below.
        insurer.Tag = 76   'страховая компания
        requisities.Tag = 77  'реквизиты договора страхования
    End Sub

    Protected Friend Shared _ParamIdentities() As Long = New Long() {76, 77}
End Class

<OfficeAddin.Action("Юридический адрес", "Юр_адрес")>
Public Class EManagerRegAddress
    Inherits AMAAddress

    ''' <summary>
    ''' InitFullAddress is called only after all four part tags have been assigned, the same order
    ''' the home address block uses.
    ''' </summary>
    Public Sub New()
        MyBase.New("Юр_адрес", ReportLib.ElementKind.Block, "Юридический адрес АУ")
        zipCode.Tag = 49
        city.Tag = 48
        line.Tag = 47
        province.Tag = 562
        InitFullAddress()
    End Sub

    Protected Friend Shared _ParamIdentities() As Long = New Long() {47, 48, 49, 562}
End Class

<OfficeAddin.Action("Домашний адрес", "Дом_адрес")>
Public Class EManagerHomeAddress
    Inherits AMAAddress

    Public Sub New()
        MyBase.New("Дом_адрес", ReportLib.ElementKind.Block, "Домашний адрес АУ")
        ' Same four address parts as the registered address, but with a different set of ids.
        zipCode.Tag = 405
        city.Tag = 407
        line.Tag = 408
        province.Tag = 406
        InitFullAddress()
    End Sub

    Protected Friend Shared _ParamIdentities() As Long = New Long() {405, 406, 407, 408}
End Class

''' <summary>
''' Like the SRO block, this has no _Eval override and relies on the inherited evaluation.
''' </summary>
<OfficeAddin.Action("Банковские реквизиты", "Банк_реквизиты")>
Public Class EManagerBankDetails
    Inherits AMAElement

    <OfficeAddin.Action("Номер счета АУ")>
    <AMAAttribute(863, "Номер_счета", "________________")>
    Protected rs As Attribute

    <OfficeAddin.Action("Наименование банка")>
    <AMAAttribute(864, "Банк", "________________")>
    Protected bankName As Attribute

    <OfficeAddin.Action("КС банка")>
    <AMAAttribute(865, "КС_банка", "________________")>
    Protected ks As Attribute

    <OfficeAddin.Action("БИК банка")>
    <AMAAttribute(866, "БИК_банка", "________________")>
    Protected bik As Attribute

    <OfficeAddin.Action("ИНН банка")>
    <AMAAttribute(867, "ИНН_банка", "________________")>
    Protected inn As Attribute

    <OfficeAddin.Action("КПП банка")>
    <AMAAttribute(868, "КПП_банка", "________________")>
    Protected kpp As Attribute

    <OfficeAddin.Action("ОГРН банка")>
    <AMAAttribute(869, "ОГРН_банка", "________________")>
    Protected ogrn As Attribute

    <OfficeAddin.Action("Адрес банка", True)>
    <AMAAttribute(870, "Адрес_банка", "________________")>
    Protected bankAddress As Attribute


    Public Sub New()
        MyBase.New("Банк_реквизиты", ReportLib.ElementKind.Block, "Банковские реквизиты АУ")
    End Sub

    Protected Friend Shared _ParamIdentities() As Long = New Long() {863, 864, 865, 864, 865, 866, 867, 868, 869, 870}
End Class

''' <summary>
''' Top-level manager block, which owns the six child blocks appended in its constructor.
''' </summary>
<OfficeAddin.Action("Управляющий", "Управляющий")>
Public Class EManager
    Inherits AMAElement

    <OfficeAddin.Action("Фамилия")>
    <AMAAttribute(401, "Фамилия", "________")>
    Protected lastName As Attribute

    <OfficeAddin.Action("Имя")>
    <AMAAttribute(402, "Имя", "________")>
    Protected firstName As Attribute

    <OfficeAddin.Action("Отчество")>
    <AMAAttribute(403, "Отчество", "________")>
    Protected middleName As Attribute

    <OfficeAddin.Action("ФИО")>
    <AMAAttribute(45, "ФИО", "________________________")>
    Protected fullName As Attribute

    <OfficeAddin.Action("И.О. Фамилия")>
    <AMAAttribute(39, "ИО_Фамилия", "____________")>
    Protected shortName As Attribute

    <OfficeAddin.Action("Фамилия И.О.")>
    <AMAAttribute(783, "Фамилия_ИО", "____________")>
    Protected lastnameIO As Attribute

    <OfficeAddin.Action("ФИО (род. пад.)")>
    <AMAAttribute(497, "ФИО.Род", "____________")>
    Protected nameRodPad As Attribute

    <OfficeAddin.Action("ФИО (дат. пад.)")>
    <AMAAttribute(577, "ФИО.Дат", "____________")>
    Protected nameDatPad As Attribute

    <OfficeAddin.Action("ФИО (твор. пад.)")>
    <AMAAttribute(578, "ФИО.Твор", "____________")>
    Protected nameTvorPad As Attribute

    <OfficeAddin.Action("ИНН", True)>
    <AMAAttribute(404, "ИНН", "________________")>
    Protected inn As Attribute

    <OfficeAddin.Action("СНИЛС")>
    <AMAAttribute(516, "СНИЛС", "________________")>
    Protected snils As Attribute

    <OfficeAddin.Action("Регистрационный номер в Росреестре")>
    <AMAAttribute(880, "Регистрационный_номер_Росреестр", "______")>
    Protected rosreestrRegNum As Attribute

    Protected _passport As EManagerPassport = Nothing
    Protected _bankDetails As EManagerBankDetails = Nothing
    ''' <summary>
    ''' An untyped field that exists only to carry an Action of type ActionTypes.Empty; Sep2 below
    ''' does the same.
    ''' </summary>
    <OfficeAddin.Action("Sep1", "Sep1", OfficeAddin.ActionTypes.Empty)>
    Private Sep1

    Protected _regAddress As EManagerRegAddress = Nothing
    Protected _homeAddress As EManagerHomeAddress = Nothing

    <OfficeAddin.Action("Рабочий адрес")>
    <AMAAttribute(4, "Раб_Адрес", "________________")>
    Protected workAddress As Attribute

    <OfficeAddin.Action("Почтовый адрес")>
    <AMAAttribute(78, "Почт_Адрес", "________________")>
    Protected postAddress As Attribute

    <OfficeAddin.Action("Факс", True)>
    <AMAAttribute(32, "Факс", "________")>
    Protected fax As Attribute

    <OfficeAddin.Action("Телефон")>
    <AMAAttribute(44, "Телефон", "______")>
    Protected phone As Attribute

    <OfficeAddin.Action("Сотовый телефон")>
    <AMAAttribute(229, "Сотовый", "____________")>
    Protected celphone As Attribute

    <OfficeAddin.Action("Электронная почта")>
    <AMAAttribute(537, "Эл_почта", "________")>
    Protected email As Attribute

    <OfficeAddin.Action("Контактный номер")>
    <AMAAttribute(773, "Контактный_номер", "")>
    Protected contactNumber As Attribute

    <OfficeAddin.Action("Контактные данные")>
    <AMAAttribute(621, "Контактные_данные", "")>
    Protected contactDetails As Attribute

    <OfficeAddin.Action("Sep2", "Sep2", OfficeAddin.ActionTypes.Empty)>
    Private Sep2

    Protected _sro As EManagerSRO = Nothing
    Protected _insurance As EManagerInsurance = Nothing

    <AMAAttribute(75, "Подготовка", "____________")>
    <OfficeAddin.Action("Свидетельство о подготовке")>
    Protected texam As Attribute

    <AMAAttribute(746, "Таблица_сведения_об_управляющем", "________________________")>
    <OfficeAddin.Action("Таблица сведения об арбитражном управляющем")>
    Protected manager_info_table As Attribute

    <AMAAttribute(760, "Факсимиле_подписи_АУ", "")>
    <OfficeAddin.Action("Факсимиле подписи АУ")>
    Protected managerSign As Attribute

    ''' <summary>
    ''' Holds 22 ids. Unlike the child classes it is only Protected Shared, since only this class
    ''' reads it.
    ''' </summary>
    Protected Shared _ParamIdentities() As Long = New Long() {45, 39, 401, 402, 403, 404, 516, 4, 78, 32, 44, 229, 75, 537, 621, 497, 577, 578, 746, 773, 783, 880}

    ''' <summary>
    ''' Order matters here. The info table is built from ManProcID, not ManagerID. The signature is
    ''' handled next, and MyBase._Eval runs last, after both custom values are set.
    ''' </summary>
    Protected Overrides Sub _Eval(ByVal context As Object)
        Dim docGen = CType(context, DocumentGenerator)
        Dim infoTable As New ManagerInfoTable(docGen.ManProcID)
        manager_info_table.Value = infoTable.GetManagerInfoTable

        ' FirstOrDefault serves only as an existence check; the parameter found is not used
        ' further. Without a "manager_sign_custom" parameter, the signature is never loaded.
        Dim managerSignExists = docGen.Params.FirstOrDefault(Function(p) p.dataname = "manager_sign_custom")
        If managerSignExists IsNot Nothing Then
            Dim manager = Data.BO.ManagerBO.GetById(docGen.ManagerID).Manager.FirstOrDefault()
            If manager IsNot Nothing AndAlso Not manager.Issign_imageNull Then
                ' The MemoryStream must stay open for as long as signBitmap is used, because
                ' Image.FromStream reads from the stream for the image's whole lifetime. This is
                ' why the two Using blocks are nested.
                Using signStream = New MemoryStream(manager.sign_image)
                Using signBitmap = CType(Image.FromStream(signStream), Bitmap)
                Dim scale As Double
                ' Fills scale through its last argument and returns the target size within a 210
                ' by 210 box. For example, if it returns 210x70 with scale 0.5 for a 420x140
                ' source, the scaled drawing below exactly fills the new bitmap.
                Dim imageSize = GeneratorUtil.ProportionalScaleImage(
                    signBitmap, 210, 210, scale)

                ' A 32bpp ARGB bitmap cleared to Transparent keeps the area around the signature
                ' strokes see-through. signImage is not disposed here, because the attribute keeps
                ' it after the method returns.
                Dim signImage = New Bitmap(imageSize.Width, imageSize.Height, Imaging.PixelFormat.Format32bppArgb)
                ' Copying the source DPI matters because DrawImage(image, x, y) sizes the drawing
                ' by the image's resolution relative to the target. With matching DPI, only the
                ' ScaleTransform factor decides the final size.
                signImage.SetResolution(signBitmap.HorizontalResolution, signBitmap.VerticalResolution)

                Using g = Graphics.FromImage(signImage)
                    g.Clear(Color.Transparent)
                    g.ScaleTransform(CSng(scale), CSng(scale))
                    g.DrawImage(signBitmap, 0, 0)
                    managerSign.Value = signImage
                End Using
                End Using
                End Using
            Else
                ' When there is no stored image, the value becomes an empty string, so managerSign
                ' holds either a Bitmap or a String.
                managerSign.Value = String.Empty
            End If
        Else
            managerSign.Value = String.Empty
        End If

        MyBase._Eval(context)
    End Sub

    ''' <summary>
    ''' Builds a new array on each call from this element's ids followed by those of the
    ''' passport, bank details, SRO, insurance and both address blocks. Duplicates are not removed.
    ''' </summary>
    Public Overrides ReadOnly Property ParamIdentities As Long()
        Get
            ' The non-generic ArrayList is converted with ToArray(GetType(Long)), which yields a
            ' real Long() for DirectCast. The result currently has 22+5+10+6+2+4+4 = 53 entries.
            Dim al As New ArrayList
            al.AddRange(_ParamIdentities)
            al.AddRange(EManagerPassport._ParamIdentities)
            al.AddRange(EManagerBankDetails._ParamIdentities)
            al.AddRange(EManagerSRO._ParamIdentities)
            al.AddRange(EManagerInsurance._ParamIdentities)
            al.AddRange(EManagerRegAddress._ParamIdentities)
            al.AddRange(EManagerHomeAddress._ParamIdentities)

            Return DirectCast(al.ToArray(GetType(Long)), Long())
        End Get
    End Property

    ''' <summary>
    ''' Children are appended in the same order that ParamIdentities concatenates their ids. Each
    ''' EManager gets its own fresh child instances.
    ''' </summary>
    Public Sub New()
        MyBase.New("Управляющий", ReportLib.ElementKind.Block, "Арбитражный управляющий")
        AppendChild(New EManagerPassport())
        AppendChild(New EManagerBankDetails)
        AppendChild(New EManagerSRO)
        AppendChild(New EManagerInsurance)
        AppendChild(New EManagerRegAddress)
        AppendChild(New EManagerHomeAddress)
    End Sub
End Class
