' Edits four message-check options held in the shared Settings instance. Load copies them into the
' controls, and only the OK button writes them back, so closing any other way leaves them
' unchanged.
Namespace CreditorClaims
Public Class MessageSettingsForm

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

    End Sub

    Private Sub FormMessageOptionsSetting_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        cbCheckAction.Checked = OBVEVO.Common.Settings.Instance.ACheckMessageAction
        ' Assigning a value outside the control's Minimum–Maximum range throws
        ' ArgumentOutOfRangeException.
        nudDays.Value = OBVEVO.Common.Settings.Instance.AMessageDays
        cbPerDay.Checked = OBVEVO.Common.Settings.Instance.ACheckMsgPerDay
        cbCheckAMANews.Checked = OBVEVO.Common.Settings.Instance.ACheckAmaNews
    End Sub

    Private Sub btnOk_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOk.Click
        OBVEVO.Common.Settings.Instance.ACheckMessageAction = cbCheckAction.Checked
        OBVEVO.Common.Settings.Instance.ACheckAmaNews = cbCheckAMANews.Checked
        ' CInt rounds the decimal value to the nearest integer, with halves going to the even
        ' number.
        OBVEVO.Common.Settings.Instance.AMessageDays = CInt(nudDays.Value)
        OBVEVO.Common.Settings.Instance.ACheckMsgPerDay = cbPerDay.Checked
    End Sub

End Class
End Namespace
