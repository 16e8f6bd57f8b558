' Declares the arbitration court element, exposing the court's name in four grammatical cases, its
' address and its region in the genitive case as template attributes.
Imports OBVEVO.Reports.CS.ReportLib.OfficeAddin
Imports OBVEVO.Reports.CS.ReportLib

''' <summary>
''' АС
''' </summary>
<Action("Арбитражный суд", "АС")>
Public Class EProcedureCourt
    Inherits AMAElement

    ''' <summary>
    ''' The same six ids as the AMAAttribute ids below, in a different order.
    ''' </summary>
    Protected Friend Shared _ParamIdentities As Long() = {2, 22, 292, 325, 618, 441}

    Sub New()
        MyBase.New("АС", ElementKind.Group, "Арбитражный суд")
    End Sub

    <AMAAttribute(22, "Наименование", "________________")> <Action("Наименование")> Protected procedurecourtName As Attribute
    <AMAAttribute(292, "Наименование.Род", "________________")> <Action("Наименование (род. пад.)")> Protected procedurecourtNameRP As Attribute
    <AMAAttribute(325, "Наименование.Твор", "________________")> <Action("Наименование (твор. пад.)")> Protected procedurecourtNameTP As Attribute
    <AMAAttribute(618, "Наименование.Предл", "________________")> <Action("Наименование (предл. пад.)")> Protected procedurecourtNamePP As Attribute
    ''' <summary>
    ''' This field has an Action but no AMAAttribute, so it has no parameter id; it only sits
    ''' between the name entries and the address entry.
    ''' </summary>
    <Action("Sep", "Sep")> Private sep As Object = Nothing
    <AMAAttribute(2, "Адрес", "________________")> <Action("Адрес")> Protected procedurecourtAddress As Attribute
    <AMAAttribute(441, "Регион.Род", "________________")> <Action("Регион (род. пад.)")> Protected procedurecourtRegion As Attribute
End Class
