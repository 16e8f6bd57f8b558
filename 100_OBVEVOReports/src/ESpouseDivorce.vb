''' <summary>
''' Divorce certificate group nested under the spouse element, with date, series, number and issuer
''' attributes carrying ids 814 to 817.
''' </summary>
<CS.ReportLib.OfficeAddin.Action("Свидетельство о расторжении брака", "Свид_раст_брака")> _
Public Class ESpouseDivorce
    Inherits AMAElement
    <AMAAttribute(814, "Дата_раст_брака", "________________________"), CS.ReportLib.OfficeAddin.Action("Дата расторжения брака")> Protected divorceDate As CS.ReportLib.Attribute 'Дата расторжения брака
    <AMAAttribute(815, "Серия", "________________________"), CS.ReportLib.OfficeAddin.Action("Серия свидетельства о расторжении брака")> Protected divorceCertificateSeries As CS.ReportLib.Attribute 'Серия свидетельства о расторжении брака
    <AMAAttribute(816, "Номер", "________________________"), CS.ReportLib.OfficeAddin.Action("Номер свидетельства о расторжении брака")> Protected divorceCertificateNumber As CS.ReportLib.Attribute 'Номер свидетельства о расторжении брака
    <AMAAttribute(817, "Выдано", "________________________"), CS.ReportLib.OfficeAddin.Action("Кем выдано свидетельство")> Protected divorceCertificateGivenBy As CS.ReportLib.Attribute 'Кем выдано свидетельство

    ''' <summary>
    ''' ESpouse.ParamIdentities appends this array, so it must list the same four ids as the
    ''' attribute fields above.
    ''' </summary>
    Protected Friend Shared _ParamIdentities As Long() = New Long() {814, 815, 816, 817}

    Public Sub New()
        ' The tag name matches the second argument of the Action attribute on the class.
        MyBase.New("Свид_раст_брака", CS.ReportLib.ElementKind.None, "Свидетельство о расторжении брака")

    End Sub

End Class
