' Offers the work-mode choices: registering a manager or choosing a database. The constructor
' copies the server manager list from LicenseManager and sets a shared loaded flag. It enables
' registration only for a new database. Registration hides this dialog, runs ManagerSearchForm2 in
' AdditionManager mode and then closes. Choosing a database passes this dialog to the admin
' controller.
Imports OBVEVO.Data
Imports OBVEVO.Data.DB
Imports OBVEVO.WebForms
Imports OBVEVO.Common
Imports OBVEVO.ServiceAdmin
Imports GARTARO.ServerLicense.Models
Imports OBVEVO.Analytics
Imports log4net

Namespace CreditorClaims
Public Class WorkModeDialog

    Private managersFromServer As List(Of managers)
    Private Shared logger As ILog = LogManager.GetLogger(GetType(WorkModeDialog))
    ''' <summary>
    ''' Shared and set to True by any construction; nothing here resets it.
    ''' </summary>
    Public Shared ManagersLoaded As Boolean = False

    Public Sub New()

        ' Этот вызов является обязательным для конструктора форм Windows Forms.
        InitializeComponent()

        ' Задайте все выполненные инициализации после вызова InitializeComponent().
        MaximizeBox = False
        MinimizeBox = False


        FormBorderStyle = Windows.Forms.FormBorderStyle.FixedDialog
        StartPosition = Windows.Forms.FormStartPosition.CenterScreen
        managersFromServer = LicenseManager.ManagersFromServer
        ManagersLoaded = True
        ' Every status other than NewDatabase disables registration.
        If Not WorkspaceState.GetStatusDB(True) = StatusDB.NewDatabase Then
            btnRegistration.Enabled = False
        End If
        GoogleAnalytics.Instance().SendScreen(Text)
    End Sub


#Region " Обработчики событий "

    Private Sub OnCloseClick(sender As Object, e As System.EventArgs)
        Close()
    End Sub

    Private Sub btnRegistration_Click(sender As Object, e As System.EventArgs) Handles btnRegistration.Click
        Me.Visible = False ' скроем дом-2 иначе он закроется по окончании последнего шага, а за ним и помощник
        Dim fReg As New ManagerSearchForm2(ManagerSearchForm2.StartMode.AdditionManager, False)
        fReg.ShowDialog()
        ' Closes whatever result the registration form returned.
        Close()
    End Sub

    Private Sub OnContactLinkClicked(sender As Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
        Process.Start("mailto:" & Settings.Instance.SupportEmail)
    End Sub
    Private Sub btnChooseDB_Click(sender As Object, e As System.EventArgs) Handles btnChooseDB.Click
        ' Only the controller of the new AdminForm is used, and this dialog is passed to it.
        Dim dbconf As New AdminForm : DirectCast(dbconf.Controller, OBVEVO.ServiceAdmin.AdminController).DialogChooseDBAfterActivation(Me)

    End Sub
#End Region


End Class
End Namespace
