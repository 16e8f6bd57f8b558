''' <summary>
''' Describes one UI command entry: its command string, title, image name, shortcut, action type,
''' grouping flag and child actions. Each constructor passes its values to the five-argument
''' constructor. That constructor sets the command, title, image name and type. When the sub-action
''' array is not Nothing, it appends the array to the untyped SubActions list. Missing values
''' default to empty strings, DefaultAction and no children. The shortcut overload sets Shortcut
''' after that call. PrSubAction builds a new Action array on every read and throws an invalid cast
''' if the list holds a non-Action item. ToString returns Title.
''' </summary>
Public Class Action
    Public Command As String = String.Empty
    Public Title As String = String.Empty
    Public ImageName As String = String.Empty
    Public Grouped As Boolean = False
    Public Shortcut As Shortcut = Shortcut.None
    Public ActionType As ActionTypes = ActionTypes.DefaultAction
    Public SubActions As New System.Collections.ArrayList
    Public ReadOnly Property PrSubAction() As Action()
        Get
            Dim act As New List(Of Action)
            For Each a As Action In Me.SubActions
                act.Add(a)
            Next
            Return act.ToArray()
        End Get
    End Property
    Sub New(ByVal command As String)
        Me.New(command, String.Empty, String.Empty, ActionTypes.DefaultAction, Nothing)
    End Sub
    Sub New(ByVal command As String, ByVal title As String)
        Me.New(command, title, String.Empty, ActionTypes.DefaultAction, Nothing)
    End Sub
    Sub New(ByVal command As String, ByVal title As String, ByVal imageName As String)
        Me.New(command, title, imageName, ActionTypes.DefaultAction, Nothing)
    End Sub
    Sub New(ByVal command As String, ByVal title As String, ByVal imageName As String, ByVal shortcut As System.Windows.Forms.Shortcut)
        Me.New(command, title, imageName, ActionTypes.DefaultAction, Nothing)
        Me.Shortcut = shortcut
    End Sub
    Sub New(ByVal command As String, ByVal title As String, ByVal imageName As String, ByVal actionType As ActionTypes)
        Me.New(command, title, imageName, actionType, Nothing)
    End Sub
    Sub New(ByVal command As String, ByVal title As String, ByVal imageName As String, ByVal actionType As ActionTypes, ByVal subActions() As Action)
        Me.Command = command
        Me.Title = title
        Me.ImageName = imageName
        Me.ActionType = actionType
        If Not IsNothing(subActions) Then
            Me.SubActions.AddRange(subActions)
        End If
    End Sub
    Public Overrides Function ToString() As String
        Return Me.Title
    End Function
End Class
