' Builds the About dialog's contact text from fixed lines plus the info and support emails read
' from the shared settings, and shows the full product version beside it. Contract and
' ElrolorNumber lines are added only when the launcher host supplies them.
Imports System.Text

Namespace CreditorClaims
Public Class AboutForm

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' Sends the form's Text after InitializeComponent has applied the designer settings.
        OBVEVO.Analytics.GoogleAnalytics.Instance.SendScreen(Text)
    End Sub

    Private Sub Form_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim sb As StringBuilder = New StringBuilder()
        sb.Append("ООО «Пример»").Append(vbNewLine).Append(vbNewLine).Append("Россия, 000000, Примерная область,").Append(vbNewLine) _
            .Append("г. Примерск, ул. Примерная, дом 1").Append(vbNewLine).Append("телефоны: +7 (000) 000 00 00, +7 (000) 000 00 01").Append(vbNewLine) _
            .Append("Email: ").Append(OBVEVO.Common.Settings.Instance.InfoEmail).Append(vbNewLine) _
            .Append("интернет: https://www.company.example").Append(vbNewLine).Append(vbNewLine) _
            .Append("Техническая поддержка").Append(vbNewLine).Append("Email: ").Append(OBVEVO.Common.Settings.Instance.SupportEmail).Append(vbNewLine) _
            .Append("Телефоны: +7 (000) 000 00 00, +7 (000) 000 00 01").Append(vbNewLine) _
            .Append("Режим работы: пн.-пт. 07.00-19.00(мск)").Append(vbNewLine) _
            .Append("                           сб.-вс. 10.00-14.00(мск)").Append(vbNewLine) _
            .Append(vbNewLine)

        ' Each optional line is skipped when its host value is Nothing or empty.
        If Not String.IsNullOrEmpty(Launcher.Host.ContractNumber) Then
            sb.Append("Договор: " & Launcher.Host.ContractNumber).Append(vbNewLine)
        End If

        If Not String.IsNullOrEmpty(Launcher.Host.ElrolorNumber) Then
            ' No newline follows this last optional line, so the text ends right after it.
            sb.Append("ЕФРСБ: " & Launcher.Host.ElrolorNumber)
        End If

        txtInfo.Text = sb.ToString
        txtVersion.Text = AppInfo.ProductVersionFull
        lblCopyright.Text = "© 2004-2026 ООО «Пример»"
    End Sub
End Class
End Namespace
