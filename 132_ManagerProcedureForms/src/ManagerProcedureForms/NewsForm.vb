' Shows one news item as HTML in a form and reports the screen to analytics when the form is
' created. Before rendering, a voting placeholder in voting news is replaced with a link built
' from the current license, and the escaped angle brackets are restored. Web links clicked inside
' the news are opened outside the form rather than in the embedded browser.
Imports log4net
Imports OBVEVO.Common
Imports OBVEVO.Analytics
Imports OBVEVO.Data.BO
Imports OBVEVO.Data
Imports OBVEVO.Common.CS
Imports WinAPIWrapper = OBVEVO.Common.CS.WinAPIWrapper

Namespace ManagerProcedureForms
    Partial Public Class NewsForm

        Private Shared ReadOnly _log As ILog = LogManager.GetLogger(GetType(NewsForm))


        Sub New()
            InitializeComponent()
            GoogleAnalytics.Instance.SendScreen(Me.Text)

        End Sub
        ''' <summary>
        ''' Отрисовка новости
        ''' </summary>
        ''' <param name="news">Новость</param>
        Public Sub ShowNews(ByVal news As NewsDS.NewsRow)
            NewsBO.ExistActiveVoting()
            If (news.is_voting AndAlso news.content.Contains("premium_au_voting_link")) Then
                ' The text "premium_au_voting_link" is replaced only in news marked as voting;
                ' other news keeps it as it is.
                news.content = news.content.Replace("premium_au_voting_link", BuildVotingLink())
            End If

            ' Content is stored with escaped angle brackets, so "&lt;b&gt;" becomes "<b>" and
            ' renders as HTML.
            htmlNews.DocumentText = news.content.Replace("&lt;", "<").Replace("&gt;", ">")
            lblNewsTitle.Text = news.title

            AddHandler htmlNews.Navigating, Sub(sender As Object, e As WebBrowserNavigatingEventArgs)
                                                If Not String.IsNullOrEmpty(e.Url.ToString) Then
                                                    Try
                                                        ' Any URL whose original text contains "http" is
                                                        ' cancelled in the embedded browser, and only
                                                        ' absolute http or https URLs are then passed to
                                                        ' ShellExecute.
                                                        If e.Url.OriginalString.IndexOf("http") >= 0 Then
                                                            e.Cancel = True
                                                            If e.Url.IsAbsoluteUri AndAlso (e.Url.Scheme = Uri.UriSchemeHttp OrElse e.Url.Scheme = Uri.UriSchemeHttps) Then
                                                                WinAPIWrapper.ShellExecute(e.Url.OriginalString)
                                                            End If
                                                        End If
                                                    Catch ex As Exception
                                                        _log.Error(ex)
                                                    End Try
                                                End If
                                            End Sub
        End Sub

        Public Shared Function BuildVotingLink() As String
            Dim managerData As ManagerDS = ManagerBO.GetById(WorkspaceState.CurrentManagerId)
            Dim link As String

            If Not OBVEVO.Common.Common.g_IsProPlus Then
                ' Without ProPlus, the link also carries the manager's registry number, giving
                ' "base?license_id=L&manager_regnum=R" against "base?license_id=L" otherwise.
                link = String.Format("{0}?license_id={1}&manager_regnum={2}", Settings.Instance.LinkToVotingPremiumAU, LicenseManager2.CurrentLicense.license_id, managerData.Manager(0).elrolor_regnum)
            Else
                link = String.Format("{0}?license_id={1}", Settings.Instance.LinkToVotingPremiumAU, LicenseManager2.CurrentLicense.license_id)
            End If

            Return link

        End Function

        Public Shared Function EncodeBase64(ByVal value As String) As String
            ' Encodes the text as UTF-8 bytes before Base64, so "é" becomes "w6k=".
            Return Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes(value))
        End Function

        Private Sub News_Shown(sender As Object, e As System.EventArgs) Handles Me.Shown
            htmlNews.Focus()
        End Sub
    End Class
End Namespace
