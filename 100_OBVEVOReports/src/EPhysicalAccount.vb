' Builds the report blocks for a citizen debtor. Two address blocks fill their parts by passing
' debtor column names to EvalAddress. The passport block reads the debtor row from the generator's
' DeptorCache by DeptorID and composes a single "issued by" text from the issuer, issue date and
' subdivision code. An abstract base declares four bank account fields for concrete account
' blocks. The attribute ids in this file are 0, and the passport block's id list is empty.
Imports OBVEVO.Reports.CS
Imports OBVEVO.Reports.CS.ReportLib
Imports Attribute = OBVEVO.Reports.CS.ReportLib.Attribute

<OfficeAddin.Action("Адрес регистрации", "Рег_адрес")>
Public Class EPhysicalRegAddress
    Inherits EDeptorAddress

    ''' <summary>
    ''' Evaluates the parts one column at a time, in the order index, region, city, street address.
    ''' It does not call MyBase._Eval.
    ''' </summary>
    Protected Overrides Sub _Eval(ByVal context As Object)
        EvalAddress(context, "post_index")
        EvalAddress(context, "region1")
        EvalAddress(context, "city")
        EvalAddress(context, "a_address")
    End Sub

    Public Sub New()
        MyBase.New("Рег_адрес", ReportLib.ElementKind.Block, "Адрес регистрации гражданина")
        zipCode.Tag = 0
        province.Tag = 0
        city.Tag = 0
        line.Tag = 0
        InitFullAddress()
    End Sub
End Class

<OfficeAddin.Action("Адрес фактический", "Факт_адрес")>
Public Class EPhysicalActualAddress
    Inherits EDeptorAddress

    ''' <summary>
    ''' Same sequence as the registration address, but over the columns with the "2" suffix.
    ''' </summary>
    Protected Overrides Sub _Eval(ByVal context As Object)
        EvalAddress(context, "post_index2")
        EvalAddress(context, "region2")
        EvalAddress(context, "city2")
        EvalAddress(context, "a_address2")
    End Sub

    Public Sub New()
        MyBase.New("Факт_адрес", ReportLib.ElementKind.Block, "Фактический адрес гражданина")
        city.Tag = 306
        line.Tag = 307
        province.Tag = 305
    End Sub

End Class

<OfficeAddin.Action("Паспортные данные", "Паспорт")>
Public Class EPhysicalPassport
    Inherits AMAElement

    <OfficeAddin.Action("Серия")>
    <AMAAttribute(0, "Серия", "____")>
    Protected passportSeries As Attribute

    <OfficeAddin.Action("Номер")>
    <AMAAttribute(0, "Номер", "________")>
    Protected passportNumber As Attribute

    <OfficeAddin.Action("Выдан")>
    <AMAAttribute(0, "Выдан", "________________")>
    Protected passportGiven As Attribute

    <OfficeAddin.Action("Место рождения")>
    <AMAAttribute(0, "Место_рождения", "________________")>
    Protected placeBirth As Attribute

    <OfficeAddin.Action("Дата рождения")>
    <AMAAttribute(0, "Дата_рождения", "________________")>
    Protected dateBirth As Attribute

    ''' <summary>
    ''' The presence of the issuer, the parsed date and the code is worked out up front. The later
    ''' steps then decide whether to append the date and code to the issuer text.
    ''' </summary>
    Protected Overrides Sub _Eval(ByVal context As Object)
        Dim docGen = CType(context, DocumentGenerator)
        Dim deptor = docGen.DeptorCache.Deptor.FindBydeptor_id(docGen.DeptorID)

        Dim isPassportGivenExists As Boolean = Not deptor.Ispassport_givenNull AndAlso Not String.IsNullOrWhiteSpace(deptor.passport_given)

        Dim passportDate As Date = Date.MinValue
        ' Date.TryParse uses the current culture. A value that fails to parse leaves the flag
        ' False, and the date is then not appended.
        Dim isPassportDateExists As Boolean = Not deptor.Ispassport_dateNull AndAlso Date.TryParse(deptor.passport_date, passportDate)
        Dim isPassportCodeExists As Boolean = Not deptor.Ispassport_codeNull AndAlso Not String.IsNullOrWhiteSpace(deptor.passport_code)

        If Not deptor.Ispassport_seriesNull AndAlso Not String.IsNullOrWhiteSpace(deptor.passport_series) Then
            passportSeries.Value = deptor.passport_series
        End If
        If Not deptor.Ispassport_numberNull AndAlso Not String.IsNullOrWhiteSpace(deptor.passport_number) Then
            passportNumber.Value = deptor.passport_number
        End If

        ' dateRegex matches dd.mm.yyyy or dd/mm/yyyy, optionally followed by "г" and dots.
        ' subDivCodeRegex matches a ddd-ddd code. Both test whether the issuer text already
        ' contains these parts.
        Dim dateRegex As New System.Text.RegularExpressions.Regex("\d{2}[.\/]\d{2}[.\/]\d{4}\s*г*\.*\s*")
        Dim subDivCodeRegex As New System.Text.RegularExpressions.Regex("\d{3}-\d{3}\s*")

        If isPassportGivenExists Then
            passportGiven.Value = deptor.passport_given
        End If

        ' The date is appended only if the text does not already contain one, so it is never
        ' written twice.
        If Not dateRegex.IsMatch(passportGiven.Value) Then
            If isPassportDateExists Then
                passportGiven.Value = passportGiven.Value.ToString.Trim & " " & passportDate.ToShortDateString & " г."
            End If
        End If

        ' Example: the text "X dd.MM.yyyy г." with code 123-456 contains a date but no code. A
        ' comma is added first, giving "X dd.MM.yyyy г., код подразделения 123-456".
        If Not subDivCodeRegex.IsMatch(passportGiven.Value) Then
            If isPassportCodeExists Then
                If dateRegex.IsMatch(passportGiven.Value) Then
                    passportGiven.Value += ","
                End If
                passportGiven.Value = passportGiven.Value.ToString.Trim & " код подразделения " & deptor.passport_code
            End If
        End If

        ' Place and date of birth are each set only when the column is non-null and not blank.
        If Not deptor.Isplace_birthNull AndAlso Not String.IsNullOrWhiteSpace(deptor.place_birth) Then
            placeBirth.Value = deptor.place_birth
        End If
        If Not deptor.Isdate_birthNull AndAlso Not String.IsNullOrWhiteSpace(deptor.date_birth) Then
            dateBirth.Value = deptor.date_birth.ToShortDateString()
        End If
    End Sub

    Public Sub New()
        MyBase.New("Паспорт", ReportLib.ElementKind.Block, "Паспортные данные гражданина")
    End Sub

    ''' <summary>
    ''' Empty, in line with every attribute in this block having id 0.
    ''' </summary>
    Protected Friend Shared _paramIdentities() As Long = New Long() {}
End Class

''' <summary>
''' Abstract base that declares only the four bank fields, all with id 0. Subclasses supply the
''' name, kind and description through the constructor.
''' </summary>
Public MustInherit Class EPhysicalAccountShort
    Inherits AMAElement

    <OfficeAddin.Action("Номер")>
    <AMAAttribute(0, "Номер", "________________")>
    Protected rs As Attribute

    <OfficeAddin.Action("Наименование банка")>
    <AMAAttribute(0, "Банк", "________________")>
    Protected bankName As Attribute

    <OfficeAddin.Action("КС банка")>
    <AMAAttribute(0, "КС_банка", "________________")>
    Protected ks As Attribute

    <OfficeAddin.Action("БИК банка")>
    <AMAAttribute(0, "БИК_банка", "________________")>
    Protected bik As Attribute

    Public Sub New(ByVal name As String, ByVal kind As ReportLib.ElementKind, ByVal desc As String)
        MyBase.New(name, kind, desc)
    End Sub
End Class
