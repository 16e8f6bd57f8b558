''' <summary>
''' Passport group nested under the spouse element, holding series, number, issuing body, unit code,
''' birthplace and birth date, with ids 802 to 807 and underscore placeholder text.
''' </summary>
<CS.ReportLib.OfficeAddin.Action("Паспортные данные", "Паспортные_данные")> _
Public Class ESpousePassport
    Inherits AMAElement
    <AMAAttribute(802, "Серия", "________"), CS.ReportLib.OfficeAddin.Action("Серия")> Protected spousePassportSeries As CS.ReportLib.Attribute 'Серия паспорта  супруга(о)
    <AMAAttribute(803, "Номер", "________"), CS.ReportLib.OfficeAddin.Action("Номер")> Protected spousePassportNumber As CS.ReportLib.Attribute 'Номер паспорта  супруга(а)
    <AMAAttribute(804, "Выдан", "________"), CS.ReportLib.OfficeAddin.Action("Выдан")> Protected spousePassportGivenBy As CS.ReportLib.Attribute 'Кем выдан паспорт  супруга(а)
    <AMAAttribute(805, "Код_подразделения", "________"), CS.ReportLib.OfficeAddin.Action("Код подразделения")> Protected spousePassportGivenByCode As CS.ReportLib.Attribute 'Код подразделения выдачи паспорта супруга(а)
    <AMAAttribute(806, "Место_рождения", "____________"), CS.ReportLib.OfficeAddin.Action("Место рождения")> Protected spouseBirthPlace As CS.ReportLib.Attribute 'Место рождения супруга(и)
    <AMAAttribute(807, "Дата_рождения", "________"), CS.ReportLib.OfficeAddin.Action("Дата рождения")> Protected spouseBirthDate As CS.ReportLib.Attribute 'Дата рождения  супруга(и)

    ''' <summary>
    ''' Read by ESpouse.ParamIdentities, which places these six ids after the name-variant ids and
    ''' before the marriage ones; the array must match the six field ids above.
    ''' </summary>
    Protected Friend Shared _ParamIdentities As Long() = New Long() {802, 803, 804, 805, 806, 807}

    Public Sub New()
        ' The tag name matches the second argument of the Action attribute on the class.
        MyBase.New("Паспортные_данные", CS.ReportLib.ElementKind.None, "Паспортные данные")

    End Sub

End Class
