' Panel whose link label advertises the info email address and a forum. The constructor first puts
' the configured address into the text, then attaches two links: a forum instruction URL and a
' mailto address. Clicking either link opens its target through the shell, and any failure is
' logged.
Imports log4net
Imports OBVEVO.Common
Namespace ManagerProcedureForms
Public Partial Class WorkGroupAdvertPanel
    Private log As ILog = LogManager.GetLogger(GetType(WorkGroupAdvertPanel))

    Public Sub New()
        InitializeComponent()

        Me.lnkAdvert.Text = Me.lnkAdvert.Text.Replace("[почта info]", Settings.Instance.InfoEmail)

        ' Characters 309 to 313 of the text, counted after the substitution above, become the
        ' forum link.
        Me.lnkAdvert.Links.Add(New LinkLabel.Link(309, 5, Interop.Instruction.InstructionUrlHelper.GetUrl(Interop.Instruction.InstructionUrlIds.WorkGroupForum)))

        Dim mailLength As Integer = Settings.Instance.InfoEmail.Length
        ' The address is located after substitution, so its span covers the real email text.
        Dim mailStart As Integer = Me.lnkAdvert.Text.IndexOf(Settings.Instance.InfoEmail)
        Me.lnkAdvert.Links.Add(New LinkLabel.Link(mailStart, mailLength, String.Format("mailto:{0}", Settings.Instance.InfoEmail)))
    End Sub

    Private Sub lnkAdvert_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkAdvert.LinkClicked
        ' Only links carrying non-empty target data are opened.
        If (e.Link IsNot Nothing AndAlso (Not String.IsNullOrEmpty(CStr(e.Link.LinkData)))) Then
            Try
                System.Diagnostics.Process.Start(e.Link.LinkData)
            Catch ex As Exception
                log.ErrorFormat("Произошла ошибка при открытии ссылки на вкладке рабочих групп. Текст ссылки: '{0}'.", e.Link.LinkData)
            End Try
        End If
    End Sub

End Class
End Namespace
