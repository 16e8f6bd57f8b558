' Declares BSP-only elements (EDataFromRequest, EMailOut, EAccountTransaction) and elements
' compiled under BU or BSP (EAssembly, EAgenda, ERepresentative), whose fields are attributes
' keyed by numeric parameter ids. Each AMAAttribute id is the Tag that AMAElement's parameter pass
' uses to fill the field from the generator's parameters. Each class also keeps its ids in a
' shared _ParamIdentities array. Container elements append child elements in their constructors
' and override ParamIdentities to return their own ids followed by their children's ids. EMailOut
' also copies values from a mail-out row before the base pass runs.
Imports OBVEVO.Data
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Word
Imports OBVEVO.Data.InternalDS
Imports OBVEVO.Reports.CS
Imports OBVEVO.Reports.CS.ReportLib
Imports OBVEVO.Reports.CS.ReportLib.OfficeAddin

#If BSP Then
''' <summary>
''' Child of EMailOut holding the request fields 821 to 823. It has no _Eval override, so when it is
''' evaluated its values come only from the base parameter pass.
''' </summary>
<CS.ReportLib.OfficeAddin.Action("Данные о запросе", "Запрос")>
Public Class EDataFromRequest : Inherits AMAElement

<AMAAttribute(821, "Получатель", "________________")>
<OfficeAddin.Action("Получатель")>
Protected recipient As Attribute

<AMAAttribute(822, "Исходящее", "от __.__.____ г.")>
<OfficeAddin.Action("Исходящее")>
Protected request As Attribute

<AMAAttribute(823, "Запрашиваемые_сведения", "________________")>
<OfficeAddin.Action("Запрашиваемые сведения")>
Protected requested_information As Attribute


''' <summary>
''' Empty, so EMailOut.ParamIdentities gains no ids from this child even though the fields above
''' carry ids 821 to 823.
''' </summary>
Protected Friend Shared _paramIdentities() As Long = {}

Public Sub New()
    MyBase.New("Запрос", ElementKind.Body, "Данные о запросе")
End Sub

End Class

<CS.ReportLib.OfficeAddin.Action("Исходящее", "Исходящее")>
Public Class EMailOut : Inherits AMAElement

    ''' <summary>
    ''' Ids 675 to 680 are overwritten from the mail-out row in _Eval whenever that row exists.
    ''' </summary>
    <AMAAttribute(675, "Номер_отправления_табл", "________________________")>
    <OfficeAddin.Action("Номер почтового отправления (таблица)")>
    Public postNumber As Attribute

    <AMAAttribute(676, "Получатель_письма", "____")>
    <OfficeAddin.Action("Получатель письма")>
    Public letterRecipient As Attribute

    <AMAAttribute(677, "Адрес_получателя", "____")>
    <OfficeAddin.Action("Адрес получателя")>
    Public recipientAddress As Attribute

    <AMAAttribute(678, "Таблица_описи_вложений", "____")>
    <OfficeAddin.Action("Таблица описи вложений")>
    Public inventoryTableAttribute As Attribute

    <AMAAttribute(679, "Количество_предметов", "____")>
    <OfficeAddin.Action("Количество предметов (шт.)")>
    Public itemsCount As Attribute

    <AMAAttribute(680, "Объявленная_ценность", "____")>
    <OfficeAddin.Action("Стоимость объявленной ценности (руб.)")>
    Public declaredValue As Attribute

    ''' <summary>
    ''' The date fields and the _ssp fields (691, 692, 747, 748, 749) are never set from the row;
    ''' they get values only from parameter rows.
    ''' </summary>
    <AMAAttribute(691, "Дата_направления_запроса_должнику", "________")>
    <OfficeAddin.Action("Дата направления запроса должнику")>
    Public dateRequestDeptor As Attribute

    <AMAAttribute(692, "Дата_направления_запроса_руководителю", "________")>
    <OfficeAddin.Action("Дата направления запроса руководителю должника")>
    Public dateRequestDirectorDeptor As Attribute

    <AMAAttribute(747, "Дата_отправки_ССП", "________")>
    <OfficeAddin.Action("Дата отправки (ССП)")>
    Public send_date_ssp As Attribute

    <AMAAttribute(748, "Адрес_доставки_ССП", "________")>
    <OfficeAddin.Action("Адрес доставки (ССП)")>
    Public delivery_address_ssp As Attribute

    <AMAAttribute(749, "Получатель_ССП", "________")>
    <OfficeAddin.Action("Получатель (ССП)")>
    Public recipient_ssp As Attribute


    Protected _dataFromRequest As EDataFromRequest = Nothing

    ''' <summary>
    ''' Eleven ids, the same as the tags of the eleven attribute fields above.
    ''' </summary>
    Protected Shared _ParamIdentities() As Long = {675, 676, 677, 678, 679, 680, 691, 692, 747, 748, 749}

    Protected Overrides Sub _Eval(ByVal context As Object)
        ' CType requires a DocumentGenerator context and throws InvalidCastException for any other
        ' type. When MailOutRow is Nothing, no row data is copied.
        Dim row As MailOutDS.MailOutRow = CType(context, DocumentGenerator).MailOutRow
        Dim table As InventoryTable = New InventoryTable(row)
        If Not row Is Nothing Then


            ' The post-number table and the inventory table both come from the InventoryTable
            ' built on the same row.
            postNumber.Value = table.GetPostNumberTable


            ' Both recipient fields take the row's sender and sender_address columns.
            letterRecipient.Value = row.sender

            recipientAddress.Value = row.sender_address

            inventoryTableAttribute.Value = table.GetInventoryTable
            ' Worked example: 3 inventory subjects give '3 шт', and a declared_amount of 1500
            ' gives '1500 руб.'.
            itemsCount.Value = table.InventorySubjectsCount.ToString + " шт"
            declaredValue.Value = row.declared_amount.ToString() + " руб."

        End If
        ' Runs after the row values are set, so a parameter row with a usable value for one of
        ' these ids is evaluated afterwards.
        MyBase._Eval(context)
    End Sub

Public Overrides ReadOnly Property ParamIdentities() As Long()
    Get
        ' Own ids come first, then the child's ids; because the child's array is empty, this
        ' returns exactly the 11 ids above.
        Dim args As ArrayList = New ArrayList
        args.AddRange(_ParamIdentities)
        args.AddRange(EDataFromRequest._paramIdentities)
        ' ToArray(GetType(Long)) returns an Array of Long, which is converted to Long() on return.
        Return args.ToArray(GetType(Long))
    End Get
End Property
Public Sub New()
    MyBase.New("Исходящее", ElementKind.Body, "Исходящее")
    ' Adds the request element as a child; its ids are the ones merged into ParamIdentities.
    Me.AppendChild(New EDataFromRequest)
End Sub
End Class

''' <summary>
''' Has no _Eval override, so ids 629 to 631 are filled only by AMAElement's parameter pass.
''' </summary>
<CS.ReportLib.OfficeAddin.Action("Доходы/расходы", "Доходы_расходы")>
Public Class EAccountTransaction : Inherits AMAElement

    <AMAAttribute(629, "Расходы_средств_АУ", "________________________")>
    <OfficeAddin.Action("Не погашенные расходы средств АУ")>
    Public ownFundsList As Attribute

    ''' <summary>
    ''' The sum fields receive whatever text the parameter row holds; nothing in this class formats
    ''' them.
    ''' </summary>
    <AMAAttribute(630, "Сумма_расходов_и_вознаграждения_АУ", "____")>
    <OfficeAddin.Action("Сумма расходов и вознаграждения АУ")>
    Public ownFundsAndFeeSum As Attribute

    <AMAAttribute(631, "Сумма_расходов_АУ", "____")>
    <OfficeAddin.Action("Сумма расходов АУ")>
    Public ownFundsSum As Attribute

    Protected Shared _ParamIdentities() As Long = New Long() {629, 630, 631}

    Public Sub New()
        MyBase.New("Доходы_расходы", ElementKind.Body, "Доходы/расходы")
    End Sub
End Class
#End If
#If BU Or BSP Then
''' <summary>
''' The numbered comments mark field order. The separator fields carry only an Empty-type action and
''' no AMAAttribute, so they have no parameter id.
''' </summary>
<CS.ReportLib.OfficeAddin.Action("Собрание", "Собрание")>
Public Class EAssembly
    Inherits AMAElement

    '1
    <AMAAttribute(481, "Дата", "«__» _____ 20__ г.")>
    <OfficeAddin.Action("Дата собрания")>
    Protected AssemblyDate As Attribute
    '2
    <AMAAttribute(459, "Адрес", "________________________")>
    <OfficeAddin.Action("Адрес собрания")>
    Protected AssemblyAddress As Attribute
    '3
    <AMAAttribute(385, "Время_начала", "«__» _____ 20__ г.")>
    <OfficeAddin.Action("Время начала собрания")>
    Protected AssemblyTime As Attribute
    '4
    ' делаем разделитель
    <OfficeAddin.Action("Sep30", "Sep30", OfficeAddin.ActionTypes.Empty)>
    Private separator30 = Nothing
    '5
    ' для ознакомления с материалами

    <AMAAttribute(514, "Ознакомление.Дата", "«__» _____ 20__ г.")>
    <OfficeAddin.Action("Дата ознакомления с материалами")>
    Protected AssemblyDate2 As Attribute

    '6

    <AMAAttribute(399, "Ознакомление.Время_начала", "«__» _____ 20__ г.")>
    <OfficeAddin.Action("Время начала ознакомления с материалами")>
    Protected AssemblyTimeBegin As Attribute

    '7

    <AMAAttribute(400, "Ознакомление.Время_окончания", "«__» _____ 20__ г.")>
    <OfficeAddin.Action("Время окончания ознакомления с материалами")>
    Protected AssemblyTimeEnd As Attribute

    '8

    <AMAAttribute(421, "Ознакомление.Адрес", "________________")>
    <OfficeAddin.Action("Адрес ознакомления с материалам")>
    Protected AssemblyTimeInfo As Attribute
    '9
    ' делаем разделитель
    <OfficeAddin.Action("Sep31", "Sep31", OfficeAddin.ActionTypes.Empty)>
    Private separator31 = Nothing
    '10
    ' регистрация участников собрания 
    <AMAAttribute(515, "Регистрация.Дата", "________________")>
    <OfficeAddin.Action("Дата регистрации")>
    Protected AssemblyRegDate As Attribute
    '11
    <AMAAttribute(387, "Регистрация.Время_начала", "________________")>
    <OfficeAddin.Action("Время начала регистрации")>
    Protected AssemblyRegBegin As Attribute
    '12
    <AMAAttribute(386, "Регистрация.Время_окончания", "________________")>     'regEnd
    <OfficeAddin.Action("Время окончания регистрации")>
    Protected AssemblyRegEnd As Attribute
    '13
    ' делаем разделитель
    <OfficeAddin.Action("Sep32", "Sep32", OfficeAddin.ActionTypes.Empty)>
    Private separator32 = Nothing
    '14
    ' выводим повестку 
    <AMAAttribute(570, "Повестка", "________________________")>
    <OfficeAddin.Action("Повестка дня")>
    Protected AgendaList As Attribute
    '15
    ' вопросы собрания

    Protected _cort As EAgenda = Nothing
    Protected _cort2 As ERepresentative = Nothing

    '16
    ' делаем разделитель
    <OfficeAddin.Action("Sep33", "Sep33", OfficeAddin.ActionTypes.Empty)>
    Private separator33 = Nothing

    '17

    <AMAAttribute(617, "Дата_собрания_продление_РИ", "________________________")>
    <OfficeAddin.Action("Дата собрания с вопросом о продлении РИ")>
    Protected LastAssemblyDateForContinieRI As Attribute
    '18
    ' делаем разделитель
    <OfficeAddin.Action("Sep34", "Sep34", OfficeAddin.ActionTypes.Empty)>
    Private separator34 = Nothing
    '19

    <AMAAttribute(695, "Дата_СК_с_избранием_КК", "________________________")>
    <OfficeAddin.Action("Дата собрания кредиторов с избранием комитета кредиторов")>
    Protected AssemblyDateWithCommCreditors As Attribute

    ''' <summary>
    ''' The last and first meeting dates, ids 740 and 683, are looked up like every other field, by
    ''' their Tag.
    ''' </summary>
    <AMAAttribute(740, "Дата_последнего_собрания", "________________________")>
    <OfficeAddin.Action("Дата последнего собрания")>
    Protected AssemblyLastDate As Attribute

    <AMAAttribute(683, "Дата_первого_собрания", "________________________")>
    <OfficeAddin.Action("Дата первого собрания")>
    Protected AssemblyFirstDate As Attribute

    '20
    'Ознакомление с принятыми решениями

    <AMAAttribute(714, "Ознакомление_с_принятыми_решениями.Дата", "________________________")>
    <OfficeAddin.Action("Дата ознакомления с принятыми решениями")>
    Protected AssemblyDesicionsMadeFamiliarizationDate As Attribute

    '21

    <AMAAttribute(715, "Ознакомление_с_принятыми_решениями.Время_начала", "________________________")>
    <OfficeAddin.Action("Время начала ознакомления с принятыми решениями")>
    Protected AssemblyDesicionsMadeFamiliarizationTimeStart As Attribute

    '22

    <AMAAttribute(716, "Ознакомление_с_принятыми_решениями.Время_окончания", "________________________")>
    <OfficeAddin.Action("Время окончания ознакомления с принятыми решениями")>
    Protected AssemblyDesicionsMadeFamiliarizationTimeFinish As Attribute

    '23

    <AMAAttribute(717, "Ознакомление_с_принятыми_решениями.Адрес", "________________________")>
    <OfficeAddin.Action("Адрес ознакомления с принятыми решениями")>
    Protected AssemblyDesicionsMadeFamiliarizationAddress As Attribute

    ''' <summary>
    ''' Holds the same 19 ids as the AMAAttribute fields above, listed in a different order. The
    ''' order does not affect the parameter lookup, which goes by each field's own Tag.
    ''' </summary>
    Protected Shared _ParamIdentities() As Long = New Long() {481, 459, 385, 399, 400, 421, 387, 386, 514, 515, 570, 617, 695, 740, 714, 715, 716, 717, _
                    683}

    Public Overrides ReadOnly Property ParamIdentities() As Long()
        Get
            ' Example: 19 own ids, then 5 from EAgenda and 8 from ERepresentative, giving 32 ids
            ' in that order.
            Dim args As ArrayList = New ArrayList
            args.AddRange(_ParamIdentities)
            args.AddRange(EAgenda._ParamIdentities)
            args.AddRange(ERepresentative._ParamIdentities)
            Return args.ToArray(GetType(Long))
        End Get
    End Property

    Public Sub New()
        MyBase.New("Собрание", ElementKind.Body, "Собрание")

        ' Children are appended in the same order in which their ids are merged in
        ' ParamIdentities.
        Me.AppendChild(New EAgenda)
        Me.AppendChild(New ERepresentative)

    End Sub

End Class

''' <summary>
''' A single agenda question; its five ids 508, 498, 499, 500 and 510 are merged into
''' EAssembly.ParamIdentities.
''' </summary>
<CS.ReportLib.OfficeAddin.Action("Вопрос повестки дня", "Вопрос")>
Public Class EAgenda
    Inherits AMAElement

    <AMAAttribute(508, "Название", "________________________")>
    <OfficeAddin.Action("Название")>
    Protected AgendaName As Attribute
    '1
    <AMAAttribute(498, "Тип_бюллетеня", "________________")>
    <OfficeAddin.Action("Тип бюллетеня")>
    Protected AgendaType As Attribute
    '2
    <AMAAttribute(499, "Номер_вопроса", "________________")>
    <OfficeAddin.Action("Номер вопроса для голосования")>
    Protected AgendaNumber As Attribute
    '3
    <AMAAttribute(500, "Формулировка_решения", "________________________")>
    <OfficeAddin.Action("Формулировка решения по вопросу")>
    Protected AgendaResult As Attribute
    '4
    <AMAAttribute(510, "Варианты_решения", "________________________")>
    <OfficeAddin.Action("Таблица с вариантами решения", "AddBookMarkAgendaVariants")>
    Protected AgendaTableVariants As Attribute

    ''' <summary>
    ''' Protected Friend Shared, so EAssembly can read it without an instance.
    ''' </summary>
    Protected Friend Shared _ParamIdentities() As Long = New Long() {508, 498, 499, 500, 510}

    ''' <summary>
    ''' Returns True only if some entry of field equals the template path exactly, using a
    ''' case-sensitive ordinal comparison. An empty list returns False.
    ''' </summary>
    Public Shared Function AddIdElementAgenda(ByVal field As ArrayList) As Boolean
        Dim IdeAgenda As String = "шаблон:\forms\agenda_variants.xslt"

        For Each val As String In field
            If (val.Equals(IdeAgenda)) Then
                Return True
            End If
        Next

        Return False
    End Function
    Public Sub New()
        MyBase.New("Вопрос", ElementKind.Body, "Вопрос повестки дня")
    End Sub
End Class

''' <summary>
''' A meeting participant; its separator reuses the Sep32 name that EAssembly also uses and has no
''' parameter id.
''' </summary>
<CS.ReportLib.OfficeAddin.Action("Участник", "Участник")>
Public Class ERepresentative
    Inherits AMAElement

    '1
    <AMAAttribute(509, "ФИО", "________________")>
    <OfficeAddin.Action("Наименование/ФИО")>
    Protected UchsobrName As Attribute

    ' делаем разделитель
    <OfficeAddin.Action("Sep32", "Sep32", OfficeAddin.ActionTypes.Empty)>
    Private separator32 = Nothing
    '4
    ' ПРЕДСТАВИТЕЛЬ или ФИО участник собрания
    ' пустить в общий список
    <AMAAttribute(501, "Представитель.ФИО", "________________")>
    <OfficeAddin.Action("ФИО Представителя")>
    Protected ReprName As Attribute
    '5
    <AMAAttribute(502, "Представитель.Адрес", "________________________")>
    <OfficeAddin.Action("Адрес представителя")>
    Protected ReprAddress As Attribute
    '6
    <AMAAttribute(503, "Представитель.Статус", "________________")>
    <OfficeAddin.Action("Статус представителя")>
    Protected ReprStatus As Attribute
    '7
    <AMAAttribute(504, "Представитель.Паспорт", "________________")>
    <OfficeAddin.Action("Паспортные данные представителя")>
    Protected ReprPassport As Attribute
    '8
    <AMAAttribute(505, "Представитель.Документ", "________________")>
    <OfficeAddin.Action("Документ предоставляющий полномочия представителя")>
    Protected ReprDocument As Attribute
    '18
    ' Число голосов.
    <AMAAttribute(506, "Число_голосов", "________________")>
    <OfficeAddin.Action("Число голосов")>
    Protected UchsobdSum As Attribute
    '19
    <AMAAttribute(507, "Процент_голосов", "________________")>
    <OfficeAddin.Action("Процент голосов")>
    Protected UchsobdPercent As Attribute

    ''' <summary>
    ''' Eight ids matching the eight attribute fields; EAssembly appends them after EAgenda's ids.
    ''' </summary>
    Protected Friend Shared _ParamIdentities() As Long = New Long() {509, _
                      501, 502, 503, 504, 505, _
                       506, 507}


    Public Sub New()
        MyBase.New("Участник", ElementKind.Body, "Участник")

    End Sub

End Class
#End If
