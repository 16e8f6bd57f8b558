' Declares the publication element, which holds newspaper issue details, the newspaper's name,
' address and bank requisites, and the EFRSB message. After base evaluation fills the attributes,
' _Eval derives a date thirty calendar days after the publication date.
Imports OBVEVO.Reports.CS.ReportLib.OfficeAddin
Imports OBVEVO.Reports.CS.ReportLib

'''<summary>
'''Публикация - публикация в газете
'''</summary>
<Action("Публикация сведений о процедуре", "Публикация")>
Public Class EPublication
    Inherits AMAElement
    ''' <summary>
    ''' A subset of _ParamIdentities covering only the newspaper's name, address and requisites.
    ''' </summary>
    Friend Shared NewspaperParamIdentities As Long() = {24, 5, 265}

    ''' <summary>
    ''' Ten ids. thirtyDaysAfterPublicate has id 0 and is not listed, because its value is computed
    ''' in _Eval.
    ''' </summary>
    Protected Friend Shared _ParamIdentities As Long() = {79, 5, 24, 41, 265, 294, 511, 542, 545, 624}

    Protected Overrides Sub _Eval(context As Object)
        ' Base evaluation runs first so that publicationDate.Value is available for the
        ' calculation below.
        MyBase._Eval(context)
        Dim pub As Date
        ' Parsing uses the current culture. A date on the 15th of a 31-day month gives the 14th of
        ' the next month, written in short-date form with " г." appended. Any value that does not
        ' parse gets the blank date pattern instead.
        If Date.TryParse(CStr(Me.publicationDate.Value), pub) Then
            Me.thirtyDaysAfterPublicate.Eval(pub.AddDays(30).ToShortDateString & " г.")
        Else
            Me.thirtyDaysAfterPublicate.Eval("__.__.______ г.")
        End If
    End Sub

    Sub New()
        MyBase.New("Публикация", ElementKind.Group, "Информация о публикации объявления")
    End Sub


    <AMAAttribute(79, "Дата", "«__» _____ 20__ г.")>
    <Action("Дата публикации в газете")>
    Protected publicationDate As Attribute
    <AMAAttribute(294, "Номер", "____")>
    <Action("Номер газеты")>
    Protected publicationNumber As Attribute
    <AMAAttribute(511, "Номер_объявления", "____")>
    <Action("Номер объявления")>
    Protected posterNumber As Attribute
    <AMAAttribute(41, "Текст", "________________________")>
    <Action("Текст объявления")>
    Protected publicationText As Attribute
    <Action("Sep", "Sep")> Private lu As Object = Nothing
    <AMAAttribute(24, "Наименование", "____________")>
    <Action("Наименование газеты")>
    Protected publicationName As Attribute
    <AMAAttribute(5, "Адрес", "________________")>
    <Action("Адрес газеты")>
    Protected publicationAddress As Attribute
    <AMAAttribute(265, "Реквизиты", "________________________")>
    <Action("Банковские реквизиты газеты")>
    Protected publicationContact As Attribute
    <Action("Sep1", "Sep1")> Private sep As Object = Nothing
    <AMAAttribute(542, "Дата_публикации_на_ЕФРСБ", "________________________")>
    <Action("Дата публикации на ЕФРСБ")>
    Protected datePublicationEFRSB As Attribute
    <AMAAttribute(545, "Номер_сообщения_на_ЕФРСБ", "________________________")>
    <Action("Номер сообщения на ЕФРСБ")>
    Protected numberPublicationEFRSB As Attribute
    <AMAAttribute(624, "Текст_сообщения", "________________________")>
    <Action("Текст сообщения")>
    Protected textPublicationEFRSB As Attribute
    <AMAAttribute(0, "Тридцать_календарных_дней_от_даты_публикации", "«__» _____ 20__ г.")>
    <Action("Тридцать календарных дней от даты публикации")>
    Protected thirtyDaysAfterPublicate As Attribute
End Class
