''' <summary>
''' Marriage certificate group nested under the spouse element, with date, series, number and issuer
''' attributes carrying ids 809 to 812.
''' </summary>
<CS.ReportLib.OfficeAddin.Action("Свидетельство о заключении брака", "Свид_закл_брака")> _
Public Class ESpouseMarriage
    Inherits AMAElement
    <AMAAttribute(809, "Дата_закл_брака", "________________________"), CS.ReportLib.OfficeAddin.Action("Дата заключения брака")> Protected marriageDate As CS.ReportLib.Attribute 'Дата заключения брака
    <AMAAttribute(810, "Серия", "________________________"), CS.ReportLib.OfficeAddin.Action("Серия свидетельства о заключении брака")> Protected marriageCertificateSeries As CS.ReportLib.Attribute 'Серия свидетельства о заключении брака
    <AMAAttribute(811, "Номер", "________________________"), CS.ReportLib.OfficeAddin.Action("Номер свидетельства о заключении брака")> Protected marriageCertificateNumber As CS.ReportLib.Attribute 'Номер свидетельства о заключении брака
    <AMAAttribute(812, "Выдано", "________________________"), CS.ReportLib.OfficeAddin.Action("Кем выдано свидетельство")> Protected marriageCertificateGivenBy As CS.ReportLib.Attribute 'Кем выдано свидетельство

    ''' <summary>
    ''' ESpouse.ParamIdentities appends this array after the passport ids, so it must match the four
    ''' field ids above.
    ''' </summary>
    Protected Friend Shared _ParamIdentities As Long() = New Long() {809, 810, 811, 812}

    Public Sub New()
        ' The tag name matches the second argument of the Action attribute on the class.
        MyBase.New("Свид_закл_брака", CS.ReportLib.ElementKind.None, "Свидетельство о заключении брака")

    End Sub

End Class
