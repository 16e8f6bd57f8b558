' Shows a terms-consent web page for one procedure and answers calls from that page. The
' constructor stores the procedure id, fits the window to small screens and attaches the load and
' key handlers. On load the browser opens a local HTML path. The page then calls OpenSite, which
' checks a URL, opens it externally and reports success or an error as JSON, or OkCloseForm, which
' closes the form with an OK result.
Imports System.Web.Script.Serialization
Imports App.Interop
Imports App.Messaging
Imports OBVEVO.Common
Imports OBVEVO.WebForms.Interfaces.BrowsersExternal.Procedures
Namespace CreditorClaims
    ''' <seealso cref="OBVEVO.WebForms.WebBrowserFormBase" />
    ''' <seealso cref="IExternalTermsCaseBook" />
    <System.Runtime.InteropServices.ComVisible(True)>
    Public Class TermsConsentForm
        Inherits OBVEVO.WebForms.WebBrowserFormBase
        Implements IExternalTermsCaseBook

#Region "Fields"

        ''' <summary>
        ''' Set once in the constructor from the caller's argument; nothing else in this class reads
        ''' it.
        ''' </summary>
        Public ProcedureGuid As Guid

        Public Shared Logger As log4net.ILog = log4net.LogManager.GetLogger(GetType(ProcedureExchangeForm))

#End Region

#Region "Properties"

        ''' <summary>
        ''' Состояние приложения
        ''' </summary>
        Private Property AMAState As WorkspaceState
            Get
                ' This throws InvalidCastException if the controller instance does not implement
                ' MainController.
                Return DirectCast(OBVEVO.UIBase.AMABaseController.Instance, MainController).AMAState
            End Get
            Set(value As WorkspaceState)
                ' Both accessors cast the shared controller instance, so the setter fails the same
                ' way as the getter when the cast does not hold.
                DirectCast(OBVEVO.UIBase.AMABaseController.Instance, MainController).AMAState = value
            End Set
        End Property

#End Region

#Region "Constructors"

        Public Sub New(ByVal procedureId As Guid)
            InitializeComponent()
            ProcedureGuid = procedureId
            Me.Text = "Согласие с офертой для поиска процедур"
            Me.ShowInTaskbar = True

            ' If the working area is 680 pixels high, the form gets height 680 and its width grows
            ' by 20. Areas of 720 or more leave the designer size unchanged.
            If Windows.Forms.Screen.FromControl(Me).WorkingArea.Height < 720 Then
                Me.Height = Windows.Forms.Screen.FromControl(Me).WorkingArea.Height
                Me.Width += 20
            End If

            ' Navigation waits for Load, so it runs only after the form exists.
            AddHandler Me.Load, AddressOf OnFormLoad
            AddHandler Me.WebBrowser.PreviewKeyDown, AddressOf OnFormPreviewKeyDown
        End Sub

#End Region

#Region "Private methods"

        ''' <summary>
        ''' Navigation starts first; the context-menu setup and the screen report (sent with the
        ''' form title) follow without waiting for the page to finish loading.
        ''' </summary>
        Public Sub OnFormLoad(ByVal sender As Object, ByVal e As EventArgs)
            Me.WebBrowser.Navigate(OBVEVO.WebForms.Helpers.PathHelper.TermsNewProcedureHtmlPath)

            SetContextMenuItemForInputElement()

            SendScreenToGoogleAnalitycs(Me.Text)
        End Sub

        Private Sub OnFormPreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.PreviewKeyDownEventArgs)
            ' Escape closes the form without setting OK, so a caller can tell this apart from
            ' OkCloseForm.
            If e.KeyValue = Keys.Escape Then
                Me.Close()
            End If
        End Sub

#End Region

#Region "IExternalTermsCaseBook Support"

        ''' <summary>
        ''' Открывает сайт и сериализует результат в JSON.
        ''' </summary>
        ''' <param name="url">URL-адрес для открытия.</param>
        ''' <returns>JSON-строка, представляющая результат операции: признак успеха и, при ошибке, сообщение об ошибке.</returns>
        Public Function OpenSite(url As String) As String Implements IExternalTermsCaseBook.OpenSite
            Dim js = New JavaScriptSerializer
            Dim errorText As String = String.Empty

            ' Every exception from OpenSiteInternal ends up here as a message, so a failure comes
            ' back to the page as an error result and is not thrown into script.
            Try
                OpenSiteInternal(url)
            Catch ex As Exception
                errorText = ex.Message
            End Try

            Dim result As String

            ' Success is decided only by whether any error text was recorded.
            If String.IsNullOrEmpty(errorText) Then
                result = js.Serialize(New ResultHolder(Of Boolean)(True))
            Else
                result = js.Serialize(New ResultOrError(Of Boolean, String)(False, errorText))
            End If

            Return result
        End Function

        ''' <summary>
        ''' WebView2 вызывает этот метод, если юзер закрыл форму с сообщением о запуске создания процедуры.
        ''' </summary>
        Public Sub OkCloseForm() Implements IExternalTermsCaseBook.OkCloseForm
            ' DialogResult is set before Close so that a caller of ShowDialog receives OK.
            Me.DialogResult = DialogResult.OK
            Me.Close()
        End Sub

        ''' <summary>
        ''' Открыть сайт
        ''' </summary>
        ''' <param name="url"></param>
        Private Sub OpenSiteInternal(url As String)
            Dim siteUri As Uri = Nothing
            ' Only absolute http or https URLs pass. A relative path or a file: URI raises
            ' ArgumentException, which OpenSite returns as an error.
            If Not Uri.TryCreate(url, UriKind.Absolute, siteUri) OrElse (siteUri.Scheme <> Uri.UriSchemeHttp AndAlso siteUri.Scheme <> Uri.UriSchemeHttps) Then
                Throw New ArgumentException("Недопустимый адрес сайта: " & url)
            End If

            Try
                WinAPIWrapper.ShellExecute(url)
                ' When ShellExecute succeeds, this exit skips the fallback below.
                Exit Sub
            Catch ex As Exception
                ' The failure is logged and swallowed so the fallback runs. If Process.Start also
                ' throws, that exception reaches OpenSite.
                Logger.ErrorFormat("Ошибка при открытии сайта support-portal.example. URL: {0}, Сообщение об ошибке: {1}", url, ex.Message)
            End Try

            System.Diagnostics.Process.Start("iexplore.exe", url)
        End Sub

#End Region

#Region "DllImports"

        Private Declare Auto Function MoveWindow Lib "user32.dll" (ByVal hWnd As IntPtr, ByVal p1 As Integer, ByVal p2 As Integer, ByVal nWidth As Integer, ByVal p4 As Integer, ByVal p5 As Boolean) As Boolean

#End Region

    End Class
End Namespace
