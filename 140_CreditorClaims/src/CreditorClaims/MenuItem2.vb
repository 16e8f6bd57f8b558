' Holds one menu entry, either an action with its visibility and optional string parameters, or a
' group whose Children array lists nested entries; each constructor fills only its own fields and
' leaves the others Nothing.
Namespace CreditorClaims
Public Class MenuItem2
    Public Access As ActionVisibility
    Public Command As OBVEVO.UIBase.Action
    Public Parameters As String()
    Public Children As MenuItem2() = Nothing
    Private view As OBVEVO.UIBase.IView = Nothing

    Public Sub New(actionCommand As OBVEVO.UIBase.Action, visibility As ActionVisibility)
        Me.Access = visibility
        Command = actionCommand
    End Sub

    Public Sub New(actionCommand As OBVEVO.UIBase.Action, parameterList As String(), visibility As ActionVisibility)
        Parameters = parameterList
        Me.Access = visibility
        Command = actionCommand
    End Sub

    Public Sub New(items As MenuItem2())

        Children = items

    End Sub
End Class
End Namespace
