''' <summary>
''' Describes the spouse data block that report templates and the Office add-in menu expose. Each
''' protected attribute field carries a numeric id, a tag name and underscore placeholder text. The
''' four nested groups (name variants, passport, marriage and divorce certificates) are attached as
''' children in the constructor. ParamIdentities merges the ids of this element and of those
''' children into one array.
''' </summary>
<CS.ReportLib.OfficeAddin.Action("Данные о супруге", "Данные_о_супруге", BeginGroup:=True)> _
Public Class ESpouse
    Inherits AMAElement
    <AMAAttribute(793, "ФИО_полностью", "____________"), CS.ReportLib.OfficeAddin.Action("ФИО (полностью)")> Protected spouseFullName As CS.ReportLib.Attribute
    Protected _spouseNameVariants As ESpouseNameVariants 'Группа полей. Варианты ФИО
    <AMAAttribute(800, "ИНН", "____________"), CS.ReportLib.OfficeAddin.Action("ИНН супруга")> Protected spouseINN As CS.ReportLib.Attribute
    <AMAAttribute(827, "СНИЛС", "____________"), CS.ReportLib.OfficeAddin.Action("СНИЛС супруга")> Protected spouseSNILS As CS.ReportLib.Attribute
    <AMAAttribute(801, "Адрес_регистрации_супруга", "____________"), CS.ReportLib.OfficeAddin.Action("Адрес регистрации супруга")> Protected spouseRegAddress As CS.ReportLib.Attribute
    <AMAAttribute(808, "Паспортные_данные_полностью", "________"), CS.ReportLib.OfficeAddin.Action("Паспортные данные (полностью)")> Protected spousePassportFull As CS.ReportLib.Attribute
    Protected _spousePassport As ESpousePassport = Nothing
    <AMAAttribute(813, "Свид_о_заключении_брака_полностью", "________________________"), CS.ReportLib.OfficeAddin.Action("Свидетельство о заключении брака (полностью)", BeginGroup:=True)> Protected marriageCertificateInfo As CS.ReportLib.Attribute
    Protected _spouseMarriage As ESpouseMarriage = Nothing
    <AMAAttribute(818, "Свид_о_расторжении_брака_полностью", "________________________"), CS.ReportLib.OfficeAddin.Action("Свидетельство о расторжении брака (полностью)")> Protected divorceCertificateInfo As CS.ReportLib.Attribute
    Protected _spouseDivorce As ESpouseDivorce = Nothing
    <AMAAttribute(824, "Брачный_договор", "________________________"), CS.ReportLib.OfficeAddin.Action("Брачный договор")> Protected marriageContract As CS.ReportLib.Attribute

    ''' <summary>
    ''' ParamIdentities reads ids only from this array and the children's arrays, not from the field
    ''' attributes, so the id of a new field must be added here too.
    ''' </summary>
    Protected Friend Shared _paramIdentities As Long() = New Long() {793, 794, 795, 796, 797, 798, 799, 800, 827, 801, 808, 813, 818, 824}

    ''' <summary>
    ''' Children are appended in a fixed order, which matches the order in which ParamIdentities
    ''' concatenates their ids.
    ''' </summary>
    Public Sub New()
        MyBase.New("Данные_о_супруге", CS.ReportLib.ElementKind.None, "Данные о супруге")
        AppendChild(New ESpouseNameVariants)
        AppendChild(New ESpousePassport)
        AppendChild(New ESpouseMarriage)
        AppendChild(New ESpouseDivorce)
    End Sub

    ''' <summary>
    ''' Builds a new array on every call: this element's 14 ids, followed by 6 name-variant, 6
    ''' passport, 4 marriage and 4 divorce ids, for 34 entries in all.
    ''' </summary>
    Public Overrides ReadOnly Property ParamIdentities() As Long()
        Get
            Dim lst As New List(Of Long)
            lst.AddRange(_paramIdentities)
            lst.AddRange(ESpouseNameVariants._ParamIdentities)
            lst.AddRange(ESpousePassport._ParamIdentities)
            lst.AddRange(ESpouseMarriage._ParamIdentities)
            lst.AddRange(ESpouseDivorce._ParamIdentities)
            Return lst.ToArray
        End Get
    End Property

End Class
