' Shows a notice that a feature is unavailable, either because the host runs as a trial or because
' technical support is not active, with links to buy or pay. The constructor sets label texts and
' width by trial state, then the button caption, then DPI scaling last so the final widths get
' scaled too.
Imports Microsoft.VisualBasic.CompilerServices
Imports OBVEVO.Common

Namespace CreditorClaims
Public Class SupportActivationForm
    Public Sub New()
        InitializeComponent()
        InitControls()
        SetButtonСaption()
        InitScale()
    End Sub

    Private Sub InitScale()
        Dim dpi = GetDpiKoeff()
        ' Only scales above 96 DPI; for example 144 DPI gives 1.5 and the form grows by half.
        If dpi <> 1 AndAlso dpi > 1 Then
            Me.Scale(New SizeF(dpi, dpi))
            ' After scaling, the second link is moved to start at the first link's right edge.
            Me.linkProfileRsitrRu.Left = GetRightLink(Me.linkDordadorRu)

            ' A scaled form taller than the screen's working area is maximized instead.
            If Screen.FromControl(Me).WorkingArea.Height < Me.ClientSize.Height Then
                Me.MaximizeBox = True
                Me.WindowState = FormWindowState.Maximized
            End If
        End If
    End Sub

    Private Function GetDpiKoeff() As Single
        ' Коэффициент для DPI 150% = 150 / 100 = 1,5
        Using g As System.Drawing.Graphics = Me.CreateGraphics()
            Return g.DpiX / 96 '100% = 96 DPI
        End Using
    End Function

    Private Sub InitControls()
        If Launcher.Host.IsTrial Then
            Me.lblTitle.Text = "Данная функция недоступна в триальной версии программы"
            Me.linkProfileRsitrRu.Visible = False
            Me.linkDordadorRu.Text = "Вы можете приобрести продукт «Помощник арбитражного управляющего» на сайте vendor.example."
            ' The clickable range starts at character 75 and spans 7 characters, so it must be
            ' updated whenever the text changes.
            Me.linkDordadorRu.LinkArea = New System.Windows.Forms.LinkArea(75, 7)
            Me.Width = 606
            Return
        End If
        Me.lblTitle.Text = "Данная функция недоступна без действующей технической поддержки"
        Me.linkProfileRsitrRu.Visible = True
        Me.linkDordadorRu.Text = "Оплатить услугу можно на сайте vendor.example"
        ' The same character range rule applies to this shorter text, which starts its link at 31.
        Me.linkDordadorRu.LinkArea = New System.Windows.Forms.LinkArea(31, 7)
        Me.Width = 586
    End Sub

    Private Sub SetButtonСaption()
        ' Outside trial mode the button keeps its designer caption and size.
        If Not Launcher.Host.IsTrial Then Return

        Me.btnOk.Text = "Купить программу LORDATEC"
        Me.btnOk.Size = New System.Drawing.Size(165, 24)

    End Sub

    Private Sub btnActivateTechSupport_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOk.Click
        LicenseManager.OpenDordadorSite()
        ' Re-reads the license after the site opens.
        WorkspaceState.InitializeLicense()
    End Sub

    Private Sub linkSupport_LinkClicked(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs) Handles linkSupport.LinkClicked
        Process.Start("mailto:" & Settings.Instance.InfoEmail)
    End Sub

    Private Sub linkDordadorRu_LinkClicked(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs) Handles linkDordadorRu.LinkClicked
        LinkToSite("https://vendor.example/")
    End Sub

    Private Sub linkProfileRsitrRu_LinkClicked(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs) Handles linkProfileRsitrRu.LinkClicked
        LinkToSite("https://vendor.example/register/ama/supkeys/")
    End Sub

    Private Function GetRightLink(ByVal eEfrsbSetting As Control) As Integer
        Return eEfrsbSetting.Left + eEfrsbSetting.Width
    End Function

    Private Sub LinkToSite(ByVal address As String)
        Try
            OBVEVO.Common.WinAPIWrapper.ShellExecute(address)
        Catch ex As Exception
            ' Wrapping the error keeps the failing address in the message.
            Throw New Exception($"Ошибка при открытии сайта {address}", ex)
        End Try
    End Sub

End Class
End Namespace
