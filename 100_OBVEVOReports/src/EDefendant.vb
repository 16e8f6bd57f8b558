' Declares the counterparty report element with three attributes: name, address and e-mail. Each
' attribute shows an underscore placeholder by default and is linked to a parameter identity
' through its Tag. The Tags set in the constructor are the same three numbers held in
' _ParamIdentities, which the ParamIdentities override returns, so the two must be changed
' together.
Option Strict Off

<OBVEVO.Reports.CS.ReportLib.OfficeAddin.Action("Контрагент", "Контрагент")> _
Public Class EDefendant
    Inherits AMAElement

    <AMAAttribute(0, "Имя", "________________")> _
    <OBVEVO.Reports.CS.ReportLib.OfficeAddin.Action("Имя")> _
        Protected defendantName As OBVEVO.Reports.CS.ReportLib.Attribute

    <AMAAttribute(0, "Адрес", "________________")> _
    <OBVEVO.Reports.CS.ReportLib.OfficeAddin.Action("Адрес")> _
    Protected defendantAddress As OBVEVO.Reports.CS.ReportLib.Attribute

    <AMAAttribute(0, "Эл_почта", "________________")> _
    <OBVEVO.Reports.CS.ReportLib.OfficeAddin.Action("Электронная почта")> _
        Protected defendantEmail As OBVEVO.Reports.CS.ReportLib.Attribute

    Protected Friend Shared _ParamIdentities() As Long = {735, 736, 856}

    Public Overrides ReadOnly Property ParamIdentities() As Long()
        Get
            ' Returns the shared array itself, so a caller that changes an element changes it for
            ' every instance.
            Return _ParamIdentities
        End Get
    End Property

    Public Sub New()
        MyBase.New("Контрагент", _
            OBVEVO.Reports.CS.ReportLib.ElementKind.Entry, _
            "Контрагент")
        Me.defendantName.Tag = 735
        Me.defendantAddress.Tag = 736
        Me.defendantEmail.Tag = 856
    End Sub

End Class
