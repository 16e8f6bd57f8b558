' Hosts a web page in a fixed-size dialog used for three tasks (full program registration, adding
' a manager, moving a workplace), chosen by the mode passed to the constructor. The constructor
' sets the title and a DPI-scaled size for that mode, then stores the mode and embedding flag. It
' also connects page script to a ManagerSearchBridge that holds this form. On Load the stored mode
' picks the index page to navigate to. Pressing Ctrl+Alt+F2 inside the browser closes the form and
' opens the key request wizard instead.
Imports OBVEVO.WebForms.Helpers

Namespace ManagerProcedureForms
Public Class ManagerSearchForm2

#Region "Fields"

	'Свойства
	Public _searchMode As SearchMode

	''' <summary>
	''' Shared, so every new form overwrites the one value seen by all instances.
	''' </summary>
	Public Shared _isEmbedded As Boolean

#End Region

#Region "Constructors"

	Public Sub New(Optional mode As SearchMode = SearchMode.Full, Optional ByVal isEmbedded As Boolean = False)
		InitializeComponent()

		' Base size for the non-Full modes is 460x450; Full uses 510x640.
		Dim height As Integer = 450
		Dim width As Integer = 460
		Select Case mode
			Case SearchMode.Full
				Me.Text = "Регистрация программы"
				height = 640
				width = 510
			Case SearchMode.BlockingWorkplace
				Me.Text = "Перенос рабочего места"
			Case Else
				Me.Text = "Добавление управляющего"
		End Select

		Using g = CreateGraphics()
			Dim dpi As Integer = CInt(g.DpiX)
			Dim factor As Double = 1
			' Scaling only enlarges: at 144 dpi the factor is 1.5, so Full becomes 765x960, while
			' any dpi of 96 or below keeps the base size.
			If dpi > 96 Then
				factor = dpi / 96
			End If
			height = CInt(height * factor)
			width = CInt(width * factor)
		End Using

		Me.ClientSize = New Size(width, height)

		' Runs after ClientSize is set so PictureBox1 is centred in the final area, e.g. width 510
		' and a 100-wide picture give Left 205.
		Me.PictureBox1.Left = CInt(Me.ClientSize.Width / 2 - Me.PictureBox1.Width / 2)
		Me.PictureBox1.Top = CInt(Me.ClientSize.Height / 2 - Me.PictureBox1.Height / 2)

		'Свойства
		_searchMode = mode

		'Общие настройки формы
		_isEmbedded = isEmbedded
		MaximizeBox = False
		MinimizeBox = False
		Me.FormBorderStyle = FormBorderStyle.FixedDialog
		StartPosition = FormStartPosition.CenterScreen

		Me.WebBrowser1.ObjectForScripting = New ManagerSearchBridge(Me)

		Me.WebBrowser1.ScriptErrorsSuppressed = True
		Me.WebBrowser1.ScrollBarsEnabled = False
		Me.WebBrowser1.IsWebBrowserContextMenuEnabled = False

		Me.ResumeLayout(False)
		' Reports the title chosen above, so Text must already be set.
		OBVEVO.Analytics.GoogleAnalytics.Instance().SendScreen(Me.Text)

	End Sub

#End Region

#Region "Methods"
	Private Sub FormRegisterManager_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load

		Dim indexPath As String = String.Empty
		' Any unlisted mode falls back to the full search page.
		Select Case _searchMode
			Case SearchMode.Full
				indexPath = PathHelper.ManagerSearchIndexPath

			Case SearchMode.AdditionManager
				indexPath = PathHelper.AdditionManagerIndexPath

			Case SearchMode.BlockingWorkplace
				indexPath = PathHelper.BlockingWorkplaceIndexPath
			Case Else
				indexPath = PathHelper.ManagerSearchIndexPath
		End Select
		WebBrowser1.Navigate(indexPath)
	End Sub

	Private Sub WebBrowser1_PreviewKeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PreviewKeyDownEventArgs) Handles WebBrowser1.PreviewKeyDown

		' All three conditions must hold: Alt, Control and F2 together.
		If e.Alt And e.Control And e.KeyCode = Keys.F2 Then
			OpenAdministratorLogin()
		End If

	End Sub

	Private Sub OpenAdministratorLogin()
		' The form is hidden and closed and its result set to Cancel before the wizard is shown
		' modally.
		Me.Visible = False
		Me.Close()

		Me.DialogResult = DialogResult.Cancel
		LicenseManager2.IsUpdateRequired = True

		Dim activation As New RequestKeyWizard()
		activation.ShowDialog()

	End Sub
#End Region

#Region "Enums"
	Public Enum SearchMode
		Full
		AdditionManager
		BlockingWorkplace
	End Enum

#End Region
End Class
End Namespace
