' Declares the element for the position title of the acting arbitration manager. The title is
' offered in full and short form, with a capital or lower-case first letter, and in the
' nominative, genitive, dative and instrumental cases. Each attribute's id also appears in the
' shared _ParamIdentities array.
Imports OBVEVO.Reports.CS.ReportLib
Imports OBVEVO.Reports.CS.ReportLib.OfficeAddin

''' <summary>
''' Информация об исполняющем обязанности арбитражного управляющего
''' </summary>
<Action("Исполняющий обязанности АУ", "ИО_АУ")>
Public Class EProcedureManagerType
    Inherits AMAElement

    ''' <summary>
    ''' Ten ids, matching the ten attributes below, listed in numeric order rather than declaration
    ''' order.
    ''' </summary>
    Protected Friend Shared _ParamIdentities As Long() = {830, 831, 832, 833, 834, 835, 836, 837, 838, 842}


    Sub New()
        MyBase.New("ИО_АУ", ElementKind.Group, "Исполняющий обязанности АУ")
    End Sub

    <AMAAttribute(830, "Должность_ИО_АУ", "____________")>
    <Action("Должность ИО АУ")>
    Protected managerAUTitle As Attribute
    <AMAAttribute(838, "Должность_ИО_АУ.сокр", "____________")>
    <Action("Должность ИО АУ (сокр.)")>
    Protected managerAUTitleShort As Attribute
    <AMAAttribute(834, "Должность_ИО_АУ_с_мал_буквы", "____________")>
    <Action("Должность ИО АУ (с мал. буквы)")>
    Protected managerAUTitleLower As Attribute
    <AMAAttribute(842, "Должность_ИО_АУ_сокр_с_мал_буквы", "____________")>
    <Action("Должность ИО АУ (с мал. буквы, сокр.)")>
    Protected managerAUTitleLowerShort As Attribute
    ''' <summary>
    ''' sep1, sep2 and sep3 are untyped fields with only an Action attribute and no parameter id.
    ''' They divide the attributes by case: nominative forms first, then genitive, dative and
    ''' instrumental.
    ''' </summary>
    <Action("Sep01", "Sep01")> private sep1 = Nothing
    <AMAAttribute(831, "Должность_ИО_АУ.Род", "____________")>
    <Action("Должность ИО АУ (род. пад.)")>
    Protected managerAUTitleRP As Attribute
    <AMAAttribute(835, "Должность_ИО_АУ_с_мал_буквы.Род", "____________")>
    <Action("Должность ИО АУ (с мал. буквы, род. пад.)")>
    Protected managerAUTitleLowerRP As Attribute
    <Action("Sep02", "Sep02")> private sep2 = Nothing
    <AMAAttribute(832, "Должность_ИО_АУ.Дат", "____________")>
    <Action("Должность ИО АУ (дат. пад.)")>
    Protected managerAUTitleDP As Attribute
    <AMAAttribute(836, "Должность_ИО_АУ_с_мал_буквы.Дат", "____________")>
    <Action("Должность ИО АУ (с мал. буквы, дат. пад.)")>
    Protected managerAUTitleLowerDP As Attribute
    <Action("Sep03", "Sep03")> private sep3 = Nothing
    <AMAAttribute(833, "Должность_ИО_АУ.Твор", "____________")>
    <Action("Должность ИО АУ (твор. пад.)")>
    Protected managerAUTitleTP As Attribute
    <AMAAttribute(837, "Должность_ИО_АУ_с_мал_буквы.Твор", "____________")>
    <Action("Должность ИО АУ (с мал. буквы, твор. пад.)")>
    Protected managerAUTitleLowerTP As Attribute
End Class
