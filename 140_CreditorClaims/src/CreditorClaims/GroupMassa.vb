' AssetsView binds an AssetsController and an AssetsState to one project-group id and writes
' rendered HTML into a WebBrowser. Both are created lazily on first access. Creating the
' controller reads the state, which in turn needs the id already stored by the constructor.
' MenuCommands holds the command ids shared by the controller and the toolbar actions.
Imports OBVEVO.UIBase

Namespace CreditorClaims
Public Class AssetsView
    Implements IView

    Public Property Controller As IController Implements IView.Controller
        Get
            Return CurController
        End Get
        Set(value As IController)

        End Set
    End Property

    Public Property State As IState Implements IView.State
        Get
            Return CurState
        End Get
        Set(value As IState)

        End Set
    End Property

    Private _curController As AssetsController = Nothing
    Public ReadOnly Property CurController() As AssetsController
        Get
            If _curController Is Nothing Then _curController = New AssetsController(Me)
            Return _curController
        End Get
    End Property

    Private _curState As AssetsState = Nothing
    Public ReadOnly Property CurState() As AssetsState
        Get
            If _curState Is Nothing Then _curState = New AssetsState(Me, CId)
            Return _curState
        End Get
    End Property

    Private CId As Guid
    Private _wb As WebBrowser

    Public Sub New(CreditId As Guid)
        CId = CreditId
    End Sub

    Public Sub New(CreditId As Guid, ByRef BrowserControl As WebBrowser)
        CId = CreditId
        _wb = BrowserControl
    End Sub

    Public Sub WriteToBrowser()
        ' OpenNew(False) discards the current document before the full page from GetFullPage is
        ' written into it.
        If Not IsNothing(_wb.Document) Then
            _wb.Document.OpenNew(False)
            _wb.Document.Write(Me.CurState.GetFullPage())
            _wb.Refresh()
        End If
    End Sub
End Class
Public NotInheritable Class MenuCommands
    Public Const NewItemsMenuCommand As String = "NewItemsMenu"
    Public Const NewItemCommand As String = "NewItem"
    Public Const NewGroupCommand As String = "NewGroup"
    Public Const RefreshCommand As String = "Refresh"

    Public Const ExpandMassaGroupsCommand As String = "ExpandMassaGroups"
End Class

End Namespace
