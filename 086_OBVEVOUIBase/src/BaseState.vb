''' <summary>
''' Holds the state for a view and tells listeners about changes. The constructor registers the
''' state as the view's State, so the view and the state refer to each other. ActionArgs is a
''' free-form object slot and can also be reached through the public mActionArgs field. Derived
''' states call RaiseStateChangedEvent with a key and an optional payload, and the event is raised
''' only when a handler is attached. StateChangedEventArgs carries the key and the payload; the
''' payload stays Nothing when only a key is given.
''' </summary>
Public Class BaseState
    Implements IState

    Private pView As IView = Nothing
    Public mActionArgs As Object = Nothing

    Public Event StateChanged(ByVal sender As Object, ByVal e As StateChangedEventArgs)

    Public Sub New(ByVal view As IView)
        view.State = Me
        pView = view
    End Sub
    Public ReadOnly Property View() As IView Implements IState.View
        Get
            Return pView
        End Get
    End Property
    Public Property ActionArgs() As Object Implements IState.ActionArgs
        Get
            Return mActionArgs
        End Get
        Set(ByVal value As Object)
            mActionArgs = value
        End Set
    End Property

    Protected Sub RaiseStateChangedEvent(ByVal key As String)
        If Not StateChangedEvent Is Nothing Then
            RaiseEvent StateChanged(Me, New StateChangedEventArgs(key))
        End If
    End Sub
    Protected Sub RaiseStateChangedEvent(ByVal key As String, ByVal args As Object)
        If Not StateChangedEvent Is Nothing Then
            RaiseEvent StateChanged(Me, New StateChangedEventArgs(key, args))
        End If
    End Sub
End Class

Public Class StateChangedEventArgs
    Inherits System.EventArgs

    Private mKey As String
    Private mArgs As Object

    Public ReadOnly Property Key() As String
        Get
            Return Me.mKey
        End Get
    End Property

    Public ReadOnly Property Args() As Object
        Get
            Return Me.mArgs
        End Get
    End Property

    Public Sub New(ByVal key As String, ByVal args As Object)
        Me.mKey = key
        Me.mArgs = args
    End Sub

    Public Sub New(ByVal key As String)
        Me.mKey = key
    End Sub
End Class
