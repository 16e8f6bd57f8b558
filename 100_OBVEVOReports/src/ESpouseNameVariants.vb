''' <summary>
''' Child group of ESpouse; the second Action argument is the same string as the element name
''' passed to the base constructor below.
''' </summary>
<CS.ReportLib.OfficeAddin.Action("ФИО", "ФИО")> _
Public Class ESpouseNameVariants
    Inherits AMAElement
    <AMAAttribute(794, "ИО_полностью", "________________________"), CS.ReportLib.OfficeAddin.Action("И.О. полностью")> Protected spouseFirstNameLastName As CS.ReportLib.Attribute 'Вариант ФИО  супруга(И.О.полностью) – формат текта (т.1)
    <AMAAttribute(795, "ФИО_Род", "____________"), CS.ReportLib.OfficeAddin.Action("ФИО (род. пад.)")> Protected spouseFullNameRodPadezh As CS.ReportLib.Attribute 'Вариант ФИО  супруга(род. пад.)               – формат текта (т.1)
    <AMAAttribute(796, "ФИО_Твор", "____________"), CS.ReportLib.OfficeAddin.Action("ФИО (твор. пад.)")> Protected spouseFullNameTvorPadezh As CS.ReportLib.Attribute 'Вариант ФИО  супруга(твор. пад.)              – формат текта (т.1)
    <AMAAttribute(797, "ФИО_Дат", "____________"), CS.ReportLib.OfficeAddin.Action("ФИО (дат. пад.)")> Protected spouseFullNameDatPadezh As CS.ReportLib.Attribute 'Вариант ФИО  супруга(дат. пад.)               – формат текта (т.1)
    <AMAAttribute(798, "Фамилия_ИО", "____________"), CS.ReportLib.OfficeAddin.Action("Фамилия И.О.")> Protected spouseShortName As CS.ReportLib.Attribute 'Вариант (фамилия) ИО  супруга      – формат текта (т.1)
    <AMAAttribute(799, "Фамилия_ИО_Дат", "____________"), CS.ReportLib.OfficeAddin.Action("Фамилия И.О. (дат. падеж)")> Protected spouseShortNameDatPadezh As CS.ReportLib.Attribute 'Вариант (фамилия) ИО  супруга      – формат текта (дат. пад.)

    ''' <summary>
    ''' Must list exactly the AMAAttribute ids of the fields above. ESpouse.ParamIdentities
    ''' appends this array first among the child arrays.
    ''' </summary>
    Protected Friend Shared _ParamIdentities As Long() = New Long() {794, 795, 796, 797, 798, 799}

    Public Sub New()
        MyBase.New("ФИО", CS.ReportLib.ElementKind.None, "ФИО")

    End Sub

End Class
