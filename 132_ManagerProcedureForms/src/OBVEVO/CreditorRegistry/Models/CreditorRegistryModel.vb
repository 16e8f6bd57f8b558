' Defines the creditor records exchanged as JSON through Newtonsoft.Json, where JsonProperty maps
' each field to its Russian key. The abstract creditor holds the contact, bank and address data
' shared by the legal-entity and natural-person subclasses. Their constructors set Тип, which lets
' IsPhysical and ViewName tell the two apart. Nested records are created along with the parent, so
' a new creditor serializes with empty nested objects rather than nulls, apart from the address
' parts. The last two classes have no attributes and serialize under their field names.
Imports System.ComponentModel
Imports Newtonsoft.Json
Imports OBVEVO.Domain.Address
Imports OBVEVO.Data.BO
Namespace OBVEVO.CreditorRegistry.Models

    ''' <summary>
    ''' A fresh instance serializes with Структурировано set to true, empty strings and an empty
    ''' nested bank record.
    ''' </summary>
    Public Class БанкКредитора
        <JsonProperty("Структурировано")>
        Public Структурировано As Boolean = True
        <JsonProperty("Расчётный_счёт")>
        Public РасчётныйСчёт As String = String.Empty
        <JsonProperty("Банк")>
        Public Банк As New РеквизитыБанка
        <JsonProperty("текст")>
        Public Текст As [String] = String.Empty

    End Class

    Public Class РеквизитыБанка
        <JsonProperty("Наименование")>
        Public Наименование As String = String.Empty
        <JsonProperty("Отделение")>
        Public Отделение As String = String.Empty
        <JsonProperty("БИК")>
        Public БИК As [String] = String.Empty
        <JsonProperty("Корреспондентский_счёт")>
        Public КорреспондентскийСчёт As [String] = String.Empty

    End Class

    ''' <summary>
    ''' Newtonsoft runs the subclass constructor first, so Тип keeps its constructor value unless
    ''' the JSON supplies its own.
    ''' </summary>
    Public MustInherit Class Кредитор
        <JsonProperty("ContactId")>
        Public ContactId As Guid?
        <JsonProperty("Тип")>
        Public Тип As [String] = String.Empty
        <JsonProperty("ИНН")>
        Public ИНН As [String] = String.Empty
        <JsonProperty("ОГРН")>
        Public ОГРН As [String] = String.Empty
        <JsonProperty("Контактные_телефоны")>
        Public КонтактныеТелефоны As [String] = String.Empty
        <JsonProperty("эл_почта")>
        Public ЭлектроннаяПочта As [String] = String.Empty
        <JsonProperty("Банковские_атрибуты")>
        Public БанковскиеАтрибуты As New БанкКредитора

        <JsonProperty("Адрес")>
        Public Адрес As New АдресКредитора

        <JsonProperty("isSendCurrentAccount")>
        Public IsSendCurrentAccount As Boolean = False

        ''' <summary>
        ''' The match is exact and case-sensitive, so only "natural" counts. A company creditor
        ''' reads false unless Тип was overwritten.
        ''' </summary>
        <JsonIgnore>
        Public ReadOnly Property IsPhysical As Boolean
            Get
                Return (Тип = "natural")
            End Get
        End Property
        <JsonIgnore>
        Public Overridable ReadOnly Property ViewName() As [String]
            Get
                Return String.Empty
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Unlike the other nested records, these Address fields start as Nothing. A new creditor
    ''' therefore serializes both as null, and code must check them before use.
    ''' </summary>
    Public Class АдресКредитора
        <JsonProperty("Фактический")>
        Public Фактический As Address

        <JsonProperty("Почтовый")>
        Public Почтовый As Address
    End Class

    Public Class КредиторЮЛ
        Inherits Кредитор
        <JsonProperty("Наименование")>
        Public Наименование As [String] = String.Empty
        <JsonProperty("Сокращенное_наименование")>
        Public СокращенноеНаименование As [String] = String.Empty '** Добавка
        <JsonProperty("Руководитель")>
        Public Руководитель As New РуководительКредитора
        Public Sub New()
            Тип = "company"
        End Sub
        ''' <summary>
        ''' Prefers the short name, then the full name, then empty. For example, an empty short name
        ''' with full name X gives X. The inner If also turns a Nothing full name into an empty
        ''' string.
        ''' </summary>
        <JsonIgnore>
        Public Overrides ReadOnly Property ViewName() As [String]
            Get
                Return If(String.IsNullOrEmpty(СокращенноеНаименование), If(String.IsNullOrEmpty(Наименование), String.Empty, Наименование), СокращенноеНаименование)
            End Get
        End Property
    End Class

    Public Class РуководительКредитора
        <JsonProperty("Фамилия")>
        Public Фамилия As String = String.Empty
        <JsonProperty("Имя")>
        Public Имя As String = String.Empty
        <JsonProperty("Отчество")>
        Public Отчество As String = String.Empty


        ''' <summary>
        ''' Name and patronymic are appended with a leading space only when non-empty. For example,
        ''' surname A, empty name and patronymic C give "A C". ToString is called on every field, so
        ''' none may be Nothing, as it would be after a JSON null.
        ''' </summary>
        <JsonIgnore>
        Public ReadOnly Property FullName() As String
            Get
                Return Фамилия.ToString() & If(Not String.IsNullOrEmpty(Имя.ToString()), " " & Имя.ToString(), String.Empty).ToString() & If(Not String.IsNullOrEmpty(Отчество.ToString()), " " & Отчество.ToString(), String.Empty).ToString()
            End Get
        End Property
    End Class

    Public Class КредиторФЛ
        Inherits Кредитор
        <JsonProperty("Фамилия")>
        Public Фамилия As [String] = String.Empty
        <JsonProperty("Имя")>
        Public Имя As [String] = String.Empty
        <JsonProperty("Отчество")>
        Public Отчество As [String] = String.Empty
        <JsonProperty("Паспорт")>
        Public Паспорт As New ПаспортКредитора

        ''' <summary>
        ''' This is evaluated on every construction through CreditorMapper, and a value present in
        ''' the JSON replaces it after construction.
        ''' </summary>
        <JsonProperty("Тип_Документа_ФизЛица")>
        Public ТипДокументаФизЛица As String = ManagerProcedureForms.CreditorMapper.GetCategoryValue(AccountCategoryBO.PassportID)

        ''' <summary>
        ''' It has no initializer, so unlike the other strings it stays Nothing and serializes as
        ''' null until set.
        ''' </summary>
        <JsonProperty("Дата_рождения")>
        Public ДатаРождения As String

        Public Sub New()
            Тип = "natural"
        End Sub
        ''' <summary>
        ''' Uses the same joining rule as the manager's FullName and has the same need for fields
        ''' that are not Nothing.
        ''' </summary>
        <JsonIgnore>
        Public ReadOnly Property FullName() As String
            Get
                Return Фамилия.ToString() & If(Not String.IsNullOrEmpty(Имя.ToString()), " " & Имя.ToString(), String.Empty).ToString() & If(Not String.IsNullOrEmpty(Отчество.ToString()), " " & Отчество.ToString(), String.Empty).ToString()
            End Get
        End Property
        <JsonIgnore>
        Public Overrides ReadOnly Property ViewName() As [String]
            Get
                Return FullName
            End Get
        End Property
    End Class

    Public Class ПаспортКредитора
        <JsonProperty("Серия")>
        Public Серия As [String] = String.Empty
        <JsonProperty("Номер")>
        Public Номер As [String] = String.Empty
        <JsonProperty("Дата_выдачи")>
        Public ДатаВыдачи As [String] = String.Empty
        <JsonProperty("Кем_выдан")>
        Public КемВыдан As New КемВыданПаспорт
    End Class

    Public Class КемВыданПаспорт
        <JsonProperty("текст")>
        Public Текст As [String] = String.Empty
    End Class

    ''' <summary>
    ''' Without JsonProperty, Newtonsoft names the keys after the fields. ОтображатьЧекБокс is the
    ''' only field here that starts as True.
    ''' </summary>
    Public Class ОтметкаОбИзменении
        Public ЯвляетсяАрхивной As Boolean = False
        Public ДатаВнесенияИзменений As String = String.Empty

        Public ОтметкаОбИзмененииТребования As String = String.Empty
        Public СледующийНомерВРеестре As String = String.Empty
        Public ОтображатьЧекБокс As Boolean = True
    End Class

    Public Class ИсключениеТребованияИзРеестра
        Public ТребованиеИсключено As Boolean = False
        Public ДатаИсключения As String = String.Empty

        Public ОснованиеИсключения As String = String.Empty
    End Class

End Namespace
