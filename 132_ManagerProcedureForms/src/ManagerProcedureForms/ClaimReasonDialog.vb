' Lets the user edit a claim reason that starts out as the default text passed to the constructor.
' A reset button is shown only while the text differs from that default. Clicking OK copies the
' current text into SubmittedReason for the calling code to read.
Namespace ManagerProcedureForms
Public Partial Class ClaimReasonDialog

    'Поле, чтобы отобразить на клиентском коде результаты диалога
    Public SubmittedReason As String
    Private ReadOnly defaultReason As String

    Public Sub New(reason As String)
        MyBase.New()

        InitializeComponent()

        defaultReason = reason
    End Sub

    Private Sub btnSetDefaultClaimReason_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSetDefaultClaimReason.Click
        Me.txtClaimReason.Text = defaultReason
    End Sub

    Private Sub txtClaimReason_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClaimReason.TextChanged
        ' Runs on every text change, including the assignment in Load, so button visibility always
        ' tracks whether the text equals the default.
        If txtClaimReason.Text = defaultReason Then
            btnSetDefaultClaimReason.Visible = False
        Else
            btnSetDefaultClaimReason.Visible = True
        End If
    End Sub

    Private Sub ClaimReasonDialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.txtClaimReason.Text = defaultReason
    End Sub

    Private Sub btnOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOk.Click
        ' SubmittedReason is assigned only here, so it stays Nothing if OK is never clicked.
        SubmittedReason = txtClaimReason.Text
    End Sub

End Class
End Namespace
