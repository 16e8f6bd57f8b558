' Confirmation dialog whose accept button is usable only while the check box is ticked. Accepting
' returns DialogResult.OK and closes the form, and the form shows the system question icon when it
' loads.
Namespace CreditorClaims
Public Class OfflineChangesDialog

    Public Sub New(ByVal ownerForm As System.Windows.Forms.Form)

        ' The owner is assigned before InitializeComponent runs.
        Owner = ownerForm

        InitializeComponent()

        Label1.Font = SystemFonts.MenuFont
        CheckBox1.Font = SystemFonts.MenuFont

        btnAccept.Font = SystemFonts.MenuFont
        btnCancel.Font = SystemFonts.MenuFont

        ' The form caption is read after InitializeComponent and sent as the analytics screen
        ' name.
        OBVEVO.Analytics.GoogleAnalytics.Instance.SendScreen(Text)

    End Sub

    Public Sub SetQuestionIcon()

        ctlImage.Image = Drawing.SystemIcons.Question.ToBitmap

    End Sub

    Private Sub CheckBox1_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBox1.CheckedChanged
        ' Unticking the box disables accept again, so OK can only come from a ticked box.
        btnAccept.Enabled = CheckBox1.Checked
    End Sub

    Private Sub btnAccept_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAccept.Click

        Me.DialogResult = DialogResult.OK

        Me.Close()

    End Sub

    Private Sub FormMessageAccept_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        SetQuestionIcon()

    End Sub

End Class
End Namespace
