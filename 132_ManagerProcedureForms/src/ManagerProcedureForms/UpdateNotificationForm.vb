' Notification form for a downloaded update: it shows the version taken from the package's file
' name in its message text, and its links either close the form or hand the path to the shared
' UpdateManager to launch the updater.
Namespace ManagerProcedureForms
Public Class UpdateNotificationForm
    Private _updateFilePath As String = String.Empty

    Public Sub New(ByVal updateFilePath As String)
        ' Этот вызов является обязательным для конструктора.
        Me.InitializeComponent()
        ' Добавьте все инициализирующие действия после вызова InitializeComponent().
        Me._updateFilePath = updateFilePath
    End Sub

    Private Sub UpdateNotificationForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.lblMessageText.Text = lblMessageText.Text.Replace("3.12.0.1", GetVersionFromFileName(_updateFilePath))
    End Sub

    Private Function GetVersionFromFileName(ByVal filePath As String) As String
        Dim fileName As String = System.IO.Path.GetFileNameWithoutExtension(filePath)
        Dim sname() As String = fileName.Split("-")
        Return sname(1)
    End Function

    Private Sub linkClose_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles linkClose.LinkClicked
        Me.Close()
    End Sub

    Private Sub linkRunUpdate_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles linkRunUpdate.LinkClicked
        ' The form is passed as the owner for the updater's message dialogs.
        UpdateManager.GetInstance().StartUpdater(_updateFilePath, Me)
    End Sub

End Class
End Namespace
