' Shows a web page in a browser control and turns clicks on two buttons in that page into events
' for the host. When loading completes, the progress handler finds the buttons by element id and
' wires their clicks. The close button reports a request number read from a page field, and the
' open button asks for a document to be opened. The found buttons are kept in fields so that
' Dispose can unhook them.
Namespace CreditorClaims
Public Class RequestBrowser
    Inherits ExtBrowserControl

    Public Delegate Sub RequestSentHandler(ByVal sender As Object, ByVal requestId As Integer)

    Public Event RequestHasBeenSent As RequestSentHandler
    Public Event OpenDocument As NotifyHandler

    Public Sub New(ByVal startUrl As String)
        ' A null or empty startUrl leaves the current URL unchanged.
        If startUrl IsNot Nothing AndAlso Not String.IsNullOrEmpty(startUrl) Then
            URL = startUrl
        End If

        ContentViewToolbar.Hide()

        ' The page elements exist only after loading, so the button lookup waits for this event.
        AddHandler Browser.ProgressChanged, AddressOf Me.Open_ProgressChanged
    End Sub

    Private Sub Open_ProgressChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.WebBrowserProgressChangedEventArgs)
        ' Progress can reach its maximum more than once for a page, so AttachButtonHandlers may
        ' run several times.
        If e.CurrentProgress = e.MaximumProgress Then
            AttachButtonHandlers()
        End If
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            RemoveHandler Browser.ProgressChanged, AddressOf Me.Open_ProgressChanged

            If btnClose IsNot Nothing Then _
                RemoveHandler btnClose.Click, AddressOf Me.CloseButton_Click

            If btnOpenDialogModal IsNot Nothing Then _
                RemoveHandler btnOpenDialogModal.Click, AddressOf Me.OpenButton_Click
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private btnClose As System.Windows.Forms.HtmlElement = Nothing
    Private btnOpenDialogModal As System.Windows.Forms.HtmlElement = Nothing

    Private Sub AttachButtonHandlers()
        If Browser.Document Is Nothing Then Exit Sub

        btnClose = Browser.Document.GetElementById("pau-request-close")

        btnOpenDialogModal = Browser.Document.GetElementById("pau-openreq-action")

        If btnClose IsNot Nothing Then
            ' Removing the handler first stops a repeated call from subscribing it twice, which
            ' would raise the event twice per click.
            RemoveHandler btnClose.Click, AddressOf Me.CloseButton_Click
            AddHandler btnClose.Click, AddressOf Me.CloseButton_Click
        End If

        If btnOpenDialogModal IsNot Nothing Then
            RemoveHandler btnOpenDialogModal.Click, AddressOf Me.OpenButton_Click
            AddHandler btnOpenDialogModal.Click, AddressOf Me.OpenButton_Click
        End If
    End Sub

    Private Sub CloseButton_Click(ByVal sender As Object, ByVal e As System.Windows.Forms.HtmlElementEventArgs)
        ' Setting ReturnValue to False cancels the element's default action in the page, such as
        ' following a link.
        e.ReturnValue = False

        ' Stays 0 when the id field is absent, while a non-numeric value attribute makes
        ' Convert.ToInt32 throw.
        Dim requestId As Integer = 0
        Dim idElement = Browser.Document.GetElementById("pau-code-request")
        If idElement IsNot Nothing Then
            requestId = Convert.ToInt32(idElement.GetAttribute("value"))
        End If

        RaiseEvent RequestHasBeenSent(Me, requestId)
    End Sub

    Private Sub OpenButton_Click(ByVal sender As Object, ByVal e As System.Windows.Forms.HtmlElementEventArgs)
        e.ReturnValue = False

        RaiseEvent OpenDocument(Me)
    End Sub

    Public Property URL As String
        Get
            Return LinkSite.OriginalString
        End Get
        Set(ByVal value As String)
            ' New Uri throws for null or for a relative or malformed string.
            LinkSite = New Uri(value)
        End Set
    End Property

End Class
End Namespace
