Namespace CreditorClaims
Public Class BuildingImportDialog

    ''' <summary>
    ''' defaultReason is the default wording shown on load and restored by the button.
    ''' </summary>
    Public Sub New(defaultReason As String)

        ' Этот вызов является обязательным.
        InitializeComponent()

        ' Добавьте все инициализирующие действия после вызова InitializeComponent().
        ClaimReasonDefault = defaultReason

    End Sub

    Private Sub FormBuildingImportFromClipboard_Load(sender As Object, e As EventArgs) Handles MyBase.Load


        txtClaimReason.Text = ClaimReasonDefault

    End Sub

    Private Sub btnSetDefaultClaimReason_Click(sender As Object, e As EventArgs) Handles btnSetDefaultClaimReason.Click
        txtClaimReason.Text = ClaimReasonDefault
    End Sub

    Private Sub txtClaimReason_TextChanged(sender As Object, e As EventArgs) Handles txtClaimReason.TextChanged

        ' The restore button shows only while the text differs from the default, so it starts
        ' hidden after Load.
        If txtClaimReason.Text = ClaimReasonDefault Then
            btnSetDefaultClaimReason.Visible = False
        Else
            btnSetDefaultClaimReason.Visible = True
        End If

    End Sub

    Private Sub btnOk_Click(sender As Object, e As EventArgs) Handles btnOk.Click
        SelectedClaimReason = txtClaimReason.Text
    End Sub

    ''' <summary>
    ''' Set only by the OK click; stays Nothing after Cancel or closing the form.
    ''' </summary>
    Public SelectedClaimReason As String
    Private ReadOnly ClaimReasonDefault As String
End Class
End Namespace
