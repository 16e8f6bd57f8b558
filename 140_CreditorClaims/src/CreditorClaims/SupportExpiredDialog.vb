' A dialog whose button closes it and whose link opens the site through LicenseManager, leaving
' the dialog open.
Namespace CreditorClaims
Public Class SupportExpiredDialog

    Public Sub New()

        ' Этот вызов является обязательным для конструктора форм Windows Forms.
        InitializeComponent()

    End Sub


    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Close()
    End Sub

    Private Sub LinkLabel2_LinkClicked(sender As Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel2.LinkClicked
        LicenseManager.OpenDordadorSite()
    End Sub
End Class
End Namespace
