' Shows the details of one action log entry in a dialog. The caller passes a log row to the public
' constructor. The Load handler copies the row's action name, timestamp, user and description into
' the controls. It reveals the open-file button only when the entry's file path names a file that
' exists at that moment, and that button opens Explorer with the file selected.
Imports System.IO

Namespace CreditorClaims
Public Class ActionLogInfoForm
    Dim _logRow As ActionLogForm.LogRowView

    Private Sub New()

        'This call is required by the designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Chains through the private constructor so the designer controls exist before the row is
    ''' stored. The row must be set before Load runs, because Load reads it without a null check.
    ''' </summary>
    Public Sub New(ByVal logRow As ActionLogForm.LogRowView)
        Me.New

        _logRow = logRow
    End Sub


    Private Sub ActionLogInfoForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        lblActionName.Text = _logRow.ActionName
        lblRecordDate.Text = String.Format("{0} {1}", _logRow.RecordDate.ToLongDateString, _logRow.RecordDate.ToLongTimeString)
        lblUserName.Text = _logRow.UserName

        tbDescription.Text = _logRow.Description

        ' Button state is changed only when the path is non-empty and the file exists; otherwise
        ' the button keeps its designer settings.
        If Not String.IsNullOrEmpty(_logRow.GetLogInfo.FilePath) AndAlso File.Exists(_logRow.GetLogInfo.FilePath) Then
            btnOpenFile.Enabled = True
            btnOpenFile.Visible = True
        End If
    End Sub


    Private Sub btnOpenFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOpenFile.Click
        Dim startInfo As ProcessStartInfo = New ProcessStartInfo
        startInfo.FileName = "explorer.exe"
        ' Quoting the path keeps paths with spaces as one argument. With /select, Explorer opens
        ' the containing folder with the file highlighted.
        startInfo.Arguments = String.Format("/select, ""{0}""", _logRow.GetLogInfo.FilePath)

        Process.Start(startInfo)
    End Sub


    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

End Class
End Namespace
