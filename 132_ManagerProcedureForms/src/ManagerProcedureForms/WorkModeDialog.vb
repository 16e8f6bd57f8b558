' Lets the user either register a manager or choose a database. The constructor caches the
' managers list from LicenseManager3 and sets the shared loaded flag. Registration is disabled
' unless the database is new. Registration hides this dialog and passes on the result of
' ManagerSearchForm2 in AdditionManager mode.
Imports OBVEVO

Namespace ManagerProcedureForms
Public Class WorkModeDialog

	Private Shared log As log4net.ILog = log4net.LogManager.GetLogger(GetType(WorkModeDialog))
	Private ManagersFromServer As List(Of GARTARO.ServerLicense.Models.managers)
	''' <summary>
	''' Shared and set by each constructor; nothing here resets it to False.
	''' </summary>
	Public Shared _isLoaded As Boolean = False

	Public Sub New()
		InitializeComponent()
		MaximizeBox = False
		MinimizeBox = False
		FormBorderStyle = FormBorderStyle.FixedDialog
		StartPosition = FormStartPosition.CenterScreen
		ManagersFromServer = LicenseManager3.ManagersFromServer
		_isLoaded = True

		'Состояние базы данных
		If WorkspaceState.GetStatusDB(True) <> OBVEVO.Data.DB.StatusDB.NewDatabase Then
			btnRegistration.Enabled = False
		End If

		OBVEVO.Analytics.GoogleAnalytics.Instance().SendScreen(Text)
	End Sub

	Private Sub btnCancel_Click(sender As Object, e As EventArgs)
		Close()
	End Sub

	Private Sub btnRegistration_Click(sender As Object, e As EventArgs) Handles btnRegistration.Click
		' Hidden so that only the search form shows while it runs modally.
		Visible = False

		Using dialog As New ManagerSearchForm2(ManagerSearchForm2.SearchMode.AdditionManager, False)
			If dialog.ShowDialog() = DialogResult.OK Then
				' OK is passed through, and any other result becomes Cancel.
				DialogResult = DialogResult.OK
			Else
				DialogResult = DialogResult.Cancel
			End If
		End Using

		Close()
	End Sub

	Private Sub linkMessageText_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs)
		Process.Start("mailto:" & Common.Settings.Instance.SupportEmail)
	End Sub

	Private Sub btnChooseDB_Click(sender As Object, e As EventArgs) Handles btnChooseDB.Click
		Using form As New AdminForm()
			' The AdminForm is created only to reach its controller and is disposed without being
			' shown. The result is OK once the call returns.
			DirectCast(form.Controller, OBVEVO.ServiceAdmin.AdminController).DialogChooseDBAfterActivation(Me)
			DialogResult = DialogResult.OK
		End Using
	End Sub
End Class
End Namespace
