' Simple dialog whose button closes it and whose link asks LicenseManager3 to open the purchase
' page.
Namespace ManagerProcedureForms
Public Class SupportExpiredDialog

	Public Sub New()
		InitializeComponent()
	End Sub

	Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
		Close()
	End Sub

	Private Sub LinkLabel2_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkLabel2.LinkClicked
		LicenseManager3.OpenDordadorBuyPage()
	End Sub
End Class
End Namespace
