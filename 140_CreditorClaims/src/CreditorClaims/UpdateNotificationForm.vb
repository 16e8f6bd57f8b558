' Tells the user an update file is ready and offers to close the notice or run the update, which
' hands the stored path to the shared UpdateManager.
Imports System.IO

Namespace CreditorClaims
Public Class UpdateNotificationForm

    Private updateFilePath As String = String.Empty

    Sub New(filePath As String)

        ' Этот вызов является обязательным для конструктора.
        InitializeComponent()

        ' Добавьте все инициализирующие действия после вызова InitializeComponent().
        Me.updateFilePath = filePath

    End Sub

    Private Sub UpdateNotificationForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        lblMessageText.Text = lblMessageText.Text.Replace("3.12.0.1", GetVersion(updateFilePath))
    End Sub
    Private Function GetVersion(filePath As String) As String
        Dim version = Path.GetFileNameWithoutExtension(filePath).Split("-"c)(1)

        Return version
    End Function
    Private Sub linkClose_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles linkClose.LinkClicked
        Close()
    End Sub

    Private Sub linkRunUpdate_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles linkRunUpdate.LinkClicked
        UpdateManager.GetInstance().LaunchUpdater(updateFilePath, Me)
    End Sub
End Class
End Namespace
