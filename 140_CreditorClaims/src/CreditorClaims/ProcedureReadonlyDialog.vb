' Shows the configured read-only procedure message, with the support address made into a clickable
' mailto link. Both shared helpers show the dialog modally, one with an owner window, and dispose
' it afterwards. The constructor loads the exclamation system icon as a bitmap, which the Disposed
' handler frees.
Imports OBVEVO.Common

Namespace CreditorClaims
Public Class ProcedureReadonlyDialog

    Public Shared Sub ShowProcedureMessage()
        Using dialog As New ProcedureReadonlyDialog()
            dialog.ShowDialog()
        End Using
    End Sub

    Public Shared Sub ShowProcedureMessageOwned(ByVal owner As IWin32Window)
        Using dialog As New ProcedureReadonlyDialog()
            dialog.ShowDialog(owner)
        End Using
    End Sub

    Public Sub New()

        ' Этот вызов является обязательным для конструктора форм Windows Forms.
        InitializeComponent()

        ' Задайте все выполненные инициализации после вызова InitializeComponent().
        Text = System.Windows.Forms.Application.ProductName
        Font = System.Drawing.SystemFonts.MessageBoxFont
        linkMessageText.Text = Settings.Instance.ProcedureReadOnlyMessage
        Dim supportEmail As String = Settings.Instance.SupportEmail
        ' Only the first occurrence of the address becomes a link; with no match IndexOf gives -1
        ' and no link is added.
        Dim emailStartPosition As Integer = linkMessageText.Text.IndexOf(supportEmail)
        If Not emailStartPosition = -1 Then
            ' The address goes into LinkData, which the click handler reads back to build the
            ' mailto target.
            linkMessageText.Links.Add(New LinkLabel.Link(emailStartPosition, supportEmail.Length, supportEmail))
        End If
        ' ToBitmap makes a new image that this dialog owns; the Disposed handler frees it.
        pbIcon.Image = WinAPIWrapper.GetSystemIcon(MessageBoxIcon.Exclamation).ToBitmap()
        pbIcon.SizeMode = PictureBoxSizeMode.StretchImage
        scaleDialog()
        ActiveControl = btnOK
    End Sub

    ''' <summary>Масштабирование во FullHD</summary>
    Private Sub scaleDialog()
        Dim scaleFactor As Single = 1 ' значение по умолчанию


        Using gr As System.Drawing.Graphics = Me.CreateGraphics()
            ' At 120 DPI this gives 1.25; at 96 DPI or less the dialog is not scaled.
            scaleFactor = gr.DpiX / 96.0F
        End Using

        If scaleFactor > 1 Then
            Me.Scale(New System.Drawing.SizeF(scaleFactor, scaleFactor))
        End If
    End Sub

    Private Sub linkMessageText_LinkClicked(sender As Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles linkMessageText.LinkClicked
        Dim id As String = e.Link.LinkData
        If Not String.IsNullOrEmpty(id) Then
            Try
                ' If no mail program can start, the error is swallowed and the dialog stays open.
                Process.Start("mailto:" & id)
            Catch ex As Exception
                'если так и не смогли начать сессию, причины придумывать уже нет сил
            End Try
        End If
    End Sub

    Private Sub btnOK_Click(sender As Object, e As System.EventArgs) Handles btnOK.Click
        DialogResult = System.Windows.Forms.DialogResult.OK
        Close()
    End Sub

    Private Sub ProcedureReadonlyDialog_Disposed(sender As Object, e As System.EventArgs) Handles Me.Disposed
        If pbIcon IsNot Nothing AndAlso pbIcon.Image IsNot Nothing Then
            pbIcon.Image.Dispose()
        End If
    End Sub
End Class
End Namespace
