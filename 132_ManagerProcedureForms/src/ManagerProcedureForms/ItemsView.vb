' View that shows the estate report in a WebBrowser control. It creates its ItemsController and
' ItemsState lazily on first access and ignores assignments to the IView Controller and State
' properties, so each view keeps one controller and one state for its lifetime.
Imports OBVEVO.UIBase

Namespace ManagerProcedureForms
    Public Class ItemsView
        Implements IView

#Region "Implementation of IView"

        Private mController As ItemsController
        Public ReadOnly Property CurController() As ItemsController
            Get
                If mController Is Nothing Then
                    ' The controller's constructor reads View.State, so creating it here also
                    ' creates the state if it does not exist yet.
                    mController = New ItemsController(Me)
                End If
                Return mController
            End Get
        End Property

        Public Property Controller() As IController Implements IView.Controller
            Get
                Return CurController
            End Get
            Set(ByVal value As IController)
            End Set
        End Property


        Private mState As ItemsState
        Public ReadOnly Property CurState() As ItemsState
            Get
                If mState Is Nothing Then
                    ' mSon must already hold the procedure id; both constructors set it before
                    ' anything can read CurState.
                    mState = New ItemsState(Me, mSon)
                End If
                Return mState
            End Get
        End Property

        Public Property State() As IState Implements IView.State
            Get
                Return CurState
            End Get
            Set(ByVal value As IState)
            End Set
        End Property

        Public Sub New(ByVal manProcId As Guid)
            mSon = manProcId
        End Sub

        Dim mSon As Guid

        Public Sub New(ByVal manProcId As Guid, ByRef browser As System.Windows.Forms.WebBrowser)
            mSon = manProcId
            mBrowser = browser
        End Sub

        Dim mBrowser As System.Windows.Forms.WebBrowser
        Public Sub RenderContent()
            ' Requires the browser constructor, since mBrowser is dereferenced here; while the
            ' browser has no document yet, nothing is rendered.
            If Not IsNothing(mBrowser.Document) Then
                ' Opens a fresh document and writes the complete page, replacing whatever the
                ' previous render produced.
                mBrowser.Document.OpenNew(False)
                mBrowser.Document.Write(CurState.GetReportHtml())
                mBrowser.Refresh()
            End If
        End Sub

#End Region
    End Class
End Namespace
