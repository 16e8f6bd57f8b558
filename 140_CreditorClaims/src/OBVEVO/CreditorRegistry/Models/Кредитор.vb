' Describes a creditor in the creditor registry as JSON data for Newtonsoft.Json, whose
' JsonProperty attributes fix the Russian key names. The abstract Кредитор holds the shared
' identity, contact, bank and address data. КредиторЮЛ and КредиторФЛ add name data and set Тип to
' "company" or "natural" in their constructors. IsPhysical and ViewName are derived from that data
' and marked JsonIgnore, so they are never written. Most fields start as empty strings or new
' nested objects, so a freshly built creditor has no null parts except the address entries and the
' birth date.
Imports Newtonsoft.Json
Imports OBVEVO.Domain.Address
Namespace OBVEVO.CreditorRegistry.Models
    ''' <summary>
    '''     Банк кредитора
    ''' </summary>
    Public Class БанкКредитора
        ''' <summary>
        ''' Структурировано
        ''' </summary>
        <JsonProperty("Структурировано")>
        Public Структурировано As Boolean = True

        ''' <summary>
        ''' Номер счета
        ''' </summary>
        <JsonProperty("Расчётный_счёт")>
        Public РасчётныйСчёт As String = String.Empty

        ''' <summary>
        ''' Банковское учреждение
        ''' </summary>
        <JsonProperty("Банк")>
        Public Банк As РеквизитыБанка = New РеквизитыБанка()

        ''' <summary>
        ''' Банковское учреждение Текст
        ''' </summary>
        <JsonProperty("текст")>
        Public Текст As String = String.Empty
    End Class


    ''' <summary>
    ''' These are the bank details held in БанкКредитора.Банк; each is a string defaulting to empty.
    ''' </summary>
    Public Class РеквизитыБанка
        ''' <summary>
        ''' Наименование
        ''' </summary>
        <JsonProperty("Наименование")>
        Public Наименование As String = String.Empty

        ''' <summary>
        ''' Отделение
        ''' </summary>
        <JsonProperty("Отделение")>
        Public Отделение As String = String.Empty

        ''' <summary>
        ''' БИК
        ''' </summary>
        <JsonProperty("БИК")>
        Public БИК As String = String.Empty

        ''' <summary>
        ''' Корреспондентский счет
        ''' </summary>
        <JsonProperty("Корреспондентский_счёт")>
        Public КорреспондентскийСчёт As String = String.Empty
    End Class

    ''' <summary>
    '''     Кредитор
    ''' </summary>
    Public MustInherit Class Кредитор
        ''' <summary>
        ''' ID Агент ( Контактное лицо)
        ''' </summary>
        <JsonProperty("ContactId")>
        Public ContactId As Guid?

        ''' <summary>
        ''' Тип заявителя (юрлицо , физлицо)
        ''' </summary>
        <JsonProperty("Тип")>
        Public Тип As String = String.Empty

        ''' <summary>
        ''' ИНН 
        ''' </summary>
        <JsonProperty("ИНН")>
        Public ИНН As String = String.Empty

        ''' <summary>
        ''' ОГРН 
        ''' </summary>
        <JsonProperty("ОГРН")>
        Public ОГРН As String = String.Empty

        ''' <summary>
        ''' Контактные телефоны 
        ''' </summary>
        <JsonProperty("Контактные_телефоны")>
        Public КонтактныеТелефоны As String = String.Empty

        ''' <summary>
        ''' Электронная почта
        ''' </summary>
        <JsonProperty("эл_почта")>
        Public ЭлектроннаяПочта As String = String.Empty

        ''' <summary>
        ''' БанковскиеАтрибуты
        ''' </summary>
        <JsonProperty("Банковские_атрибуты")>
        Public БанковскиеАтрибуты As БанкКредитора = New БанкКредитора()

        ''' <summary>
        ''' Адрес кредитора
        ''' </summary>
        <JsonProperty("Адрес")>
        Public Адрес As АдресКредитора = New АдресКредитора()

        ''' <summary>
        ''' This key is English, unlike the Russian keys around it; it defaults to False when absent
        ''' from the JSON.
        ''' </summary>
        <JsonProperty("isSendCurrentAccount")>
        Public IsSendCurrentAccount As Boolean = False

        ''' <summary>
        ''' The result is true when Тип is "natural", which the КредиторФЛ constructor sets. A Тип
        ''' value read from JSON replaces the constructor value.
        ''' </summary>
        <JsonIgnore>
        Public ReadOnly Property IsPhysical As Boolean
            Get
                Return Тип = "natural"
            End Get
        End Property

        ''' <summary>
        ''' The base returns an empty string; both subclasses here override it with their own name
        ''' rule.
        ''' </summary>
        <JsonIgnore>
        Public Overridable ReadOnly Property ViewName As String
            Get
                Return String.Empty
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Both addresses have no initializer, so they stay Nothing until assigned or read from JSON,
    ''' unlike the other nested objects.
    ''' </summary>
    Public Class АдресКредитора
        ''' <summary>
        '''     Фактический
        ''' </summary>
        <JsonProperty("Фактический")>
        Public Фактический As Address

        ''' <summary>
        '''     Почтовый
        ''' </summary>
        <JsonProperty("Почтовый")>
        Public Почтовый As Address
    End Class

    ''' <summary>
    ''' Юрлицо
    ''' </summary>
    Public Class КредиторЮЛ
        Inherits Кредитор

        ''' <summary>
        ''' Наименование
        ''' </summary>
        <JsonProperty("Наименование")>
        Public Наименование As String = String.Empty

        ''' <summary>
        ''' Сокращенное наименование
        ''' </summary>
        <JsonProperty("Сокращенное_наименование")>
        Public СокращенноеНаименование As String = String.Empty

        ''' <summary>
        ''' Руководитель
        ''' </summary>
        <JsonProperty("Руководитель")>
        Public Руководитель As РуководительКредитора = New РуководительКредитора

        ''' <summary>
        ''' The constructor sets the type key used by IsPhysical; deserialization runs it first,
        ''' then applies any Тип present in the JSON.
        ''' </summary>
        Public Sub New()
            Тип = "company"
        End Sub

        <JsonIgnore>
        Public Overrides ReadOnly Property ViewName As String
            Get
                ' The short name is preferred, then the full name. Both are checked with
                ' IsNullOrEmpty, so a null name falls through. For example, a short name "" with a
                ' full name "X" gives "X", and two missing names give an empty string, never
                ' Nothing.
                If String.IsNullOrEmpty(СокращенноеНаименование) Then
                    If String.IsNullOrEmpty(Наименование) Then
                        Return String.Empty
                    Else
                        Return Наименование
                    End If
                Else
                    Return СокращенноеНаименование
                End If
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Holds the director's name parts for a company creditor; FullName joins them for display.
    ''' </summary>
    Public Class РуководительКредитора
        ''' <summary>
        ''' Фамилия
        ''' </summary>
        <JsonProperty("Фамилия")>
        Public Фамилия As String = String.Empty

        ''' <summary>
        ''' Имя
        ''' </summary>
        <JsonProperty("Имя")>
        Public Имя As String = String.Empty

        ''' <summary>
        ''' Отчество
        ''' </summary>
        <JsonProperty("Отчество")>
        Public Отчество As String = String.Empty

        <JsonIgnore>
        Public ReadOnly Property FullName As String
            Get
                ' The surname comes first, and each later part is added with a leading space only
                ' when it is non-empty. For example, "A", "" and "C" give "A C", with no double
                ' space.
                Return Фамилия.ToString() &
                    IIf(Not String.IsNullOrEmpty(Имя.ToString()), " " & Имя.ToString(), String.Empty).ToString() &
                    IIf(Not String.IsNullOrEmpty(Отчество.ToString()), " " & Отчество.ToString(), String.Empty).ToString()
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Физлицо
    ''' </summary>
    Public Class КредиторФЛ
        Inherits Кредитор

        ''' <summary>
        ''' Фамилия
        ''' </summary>
        <JsonProperty("Фамилия")>
        Public Фамилия As String = String.Empty

        ''' <summary>
        ''' Имя
        ''' </summary>
        <JsonProperty("Имя")>
        Public Имя As String = String.Empty

        ''' <summary>
        ''' Отчество
        ''' </summary>
        <JsonProperty("Отчество")>
        Public Отчество As String = String.Empty

        ''' <summary>
        ''' Паспорт
        ''' </summary>
        <JsonProperty("Паспорт")>
        Public Паспорт As ПаспортКредитора = New ПаспортКредитора

        ''' <summary>
        ''' Тип документа ФизЛица
        ''' </summary>
        <JsonProperty("Тип_Документа_ФизЛица")>
        Public ТипДокументаФизЛица As String = CreditorClaims.ContactMapper.GetCategoryValue(OBVEVO.Data.BO.AccountCategoryBO.PassportID)

        ''' <summary>
        ''' There is no initializer here, so the birth date stays Nothing unless set, and it is kept
        ''' as a string rather than a date type.
        ''' </summary>
        <JsonProperty("Дата_рождения")>
        Public ДатаРождения As String

        ''' <summary>
        ''' Полное имя
        ''' </summary>
        <JsonIgnore>
        Public ReadOnly Property FullName As String
            Get
                ' The join rule matches the director's FullName: "A", "B", "" give "A B".
                Return Фамилия.ToString() &
                    IIf(Not String.IsNullOrEmpty(Имя.ToString()), " " & Имя.ToString(), String.Empty).ToString() &
                    IIf(Not String.IsNullOrEmpty(Отчество.ToString()), " " & Отчество.ToString(), String.Empty).ToString()
            End Get
        End Property

        ''' <summary>
        ''' The constructor sets Тип to "natural", which makes IsPhysical true for a newly built
        ''' instance.
        ''' </summary>
        Public Sub New()
            Тип = "natural"
        End Sub

        <JsonIgnore>
        Public Overrides ReadOnly Property ViewName As String
            Get
                ' A natural person is shown by the joined full name, so ViewName is empty only
                ' when every name part is empty.
                Return FullName
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Passport data for a natural person: series, number and issue date are all plain strings, and
    ''' the issuer is a nested object.
    ''' </summary>
    Public Class ПаспортКредитора
        ''' <summary>
        ''' Серия
        ''' </summary>
        <JsonProperty("Серия")>
        Public Серия As String = String.Empty

        ''' <summary>
        ''' Номер
        ''' </summary>
        <JsonProperty("Номер")>
        Public Номер As String = String.Empty

        ''' <summary>
        ''' Дата выдачи
        ''' </summary>
        <JsonProperty("Дата_выдачи")>
        Public ДатаВыдачи As String = String.Empty

        ''' <summary>
        ''' Кем выдан
        ''' </summary>
        <JsonProperty("Кем_выдан")>
        Public КемВыдан As КемВыданПаспорт = New КемВыданПаспорт
    End Class

    ''' <summary>
    ''' The issuing authority is wrapped in an object with a single "текст" key rather than stored
    ''' as a plain string.
    ''' </summary>
    Public Class КемВыданПаспорт
        ''' <summary>
        '''  Текст
        ''' </summary>
        <JsonProperty("текст")>
        Public Текст As String = String.Empty
    End Class

    ''' <summary>
    ''' These fields carry no JsonProperty attributes, so Newtonsoft.Json uses the field names as
    ''' keys. By default the mark is not archived and the checkbox is shown.
    ''' </summary>
    Public Class ОтметкаОбИзменении
        Public ЯвляетсяАрхивной As Boolean = False
        Public ДатаВнесенияИзменений As String = String.Empty
        Public ОтметкаОбИзмененииТребования As String = String.Empty
        Public СледующийНомерВРеестре As String = String.Empty
        Public ОтображатьЧекБокс As Boolean = True
    End Class

    ''' <summary>
    ''' Also written under the field names; the default means not excluded, with an empty date and
    ''' an empty reason.
    ''' </summary>
    Public Class ИсключениеТребованияИзРеестра
        Public ТребованиеИсключено As Boolean = False
        Public ДатаИсключения As String = String.Empty
        Public ОснованиеИсключения As String = String.Empty
    End Class
End Namespace
