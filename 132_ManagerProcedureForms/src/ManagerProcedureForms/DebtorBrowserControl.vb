' Hosts a web page for debtor data and exposes itself to that page's script through
' ObjectForScripting. NavigateToIndex loads the absolute PathToIndex address and re-hooks context
' menu handling on every completed document. Reading Content asks the page for the debtor data to
' save. Writing Content parks a string that the page fetches exactly once through
' TakeContentToSave. The data therefore moves host to page through that pull, and page to host
' through the script call.
Imports OBVEVO.WebForms.Helpers

Namespace ManagerProcedureForms
    <System.Runtime.InteropServices.ComVisibleAttribute(True)> _
    Partial Public Class DebtorBrowserControl

        Private _pagetoindex As String

        Public Property PathToIndex() As String
            Get
                Return Me._pagetoindex
            End Get
            Set(ByVal value As String)
                Me._pagetoindex = value
            End Set
        End Property

        Public Sub New()
            MyBase.New()

            InitializeComponent()
            ' Lets page script call this control's public members as window.external; this depends
            ' on the COM visible attribute on the class.
            _browser.ObjectForScripting = Me
        End Sub

        ''' <summary>
        ''' Переходим в index.htm
        ''' </summary>
        Public Sub NavigateToIndex()
            ' The handler is detached and reattached so that repeated navigation keeps a single
            ' DocumentCompleted subscription.
            RemoveHandler _browser.DocumentCompleted, AddressOf Browser_DocumentCompleted
            AddHandler _browser.DocumentCompleted, AddressOf Browser_DocumentCompleted
            ' A relative or unset PathToIndex makes the Uri constructor throw.
            _browser.Navigate(New Uri(PathToIndex, UriKind.Absolute))
        End Sub

        Private Sub Browser_DocumentCompleted(sender As Object, e As WebBrowserDocumentCompletedEventArgs)
            If _browser.Document IsNot Nothing Then
                ' Removing before adding keeps a single subscription when the same document
                ' completes again.
                RemoveHandler _browser.Document.ContextMenuShowing, AddressOf DisableDefaultContextMenu
                AddHandler _browser.Document.ContextMenuShowing, AddressOf DisableDefaultContextMenu
            End If
        End Sub

        Private Sub DisableDefaultContextMenu(sender As Object, e As HtmlElementEventArgs)
            Dim testSender As HtmlDocument = TryCast(sender, HtmlDocument)
            If testSender IsNot Nothing Then
                Dim elem As HtmlElement = testSender.GetElementFromPoint(e.ClientMousePosition)
                ' ReturnValue False cancels the default context menu; ContextMenuHelper decides
                ' per element under the cursor.
                e.ReturnValue = ContextMenuHelper.IsHtmlElementContextMenuAvailable(elem)
            End If
        End Sub

        Private Tmp_content As String = Nothing

        Public Property Content() As String
            Get
                If (DesignMode) Then Return Nothing
                ' Requires a loaded document whose script defines this function; a null result
                ' becomes Nothing rather than an empty string.
                Dim o As Object = _browser.Document.InvokeScript("global_external_AMA_GetDebtorToSave")
                Return If(o Is Nothing, Nothing, o.ToString())
            End Get
            Set(ByVal value As String)
                Tmp_content = value
            End Set
        End Property

        'Для обращения из js
        Public Function TakeContentToSave() As String
            ' Returns the parked value and clears it, so each value set through Content is
            ' delivered to script at most once.
            Dim result As String = Tmp_content
            Tmp_content = Nothing
            Return result
        End Function

    End Class
End Namespace
