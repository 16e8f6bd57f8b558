Public Delegate Sub StateChangedEventHandler(ByVal sender As Object, ByVal e As StateChangedEventArgs)

Public Enum ActionTypes
    ''' <summary>
    ''' Empty is the first member and the default value; PopupMenuHelper turns Empty actions
    ''' into separators.
    ''' </summary>
    Empty
 ''' <summary>
 ''' ОБычный экшн
 ''' </summary>
 ''' <remarks></remarks>
 DefaultAction
 Checked
 ComboBox
    Menu
    MixedTool
    TextBox
    ''' <summary>
    ''' In popup menus, a Mark action whose ImageName starts with "#" gets a drawn circle.
    ''' </summary>
    Mark
    ''' <summary>
    ''' A task-panel item that runs without first activating its group (CommandTask/CommandMenuItem).
    ''' </summary>
    Acces
    ' The group type the navigation tasks test for (a group's own command runs only when the action's is disabled)
    AMAGroup = 9301
End Enum

Public Interface IController

    ''' <summary>
    ''' Представление, которым занимается контроллер
    ''' </summary>
    ReadOnly Property View() As IView

    ''' <summary>
    ''' Commands are the Action.Command strings that PopupMenuHelper passes here unchanged.
    ''' </summary>
    Sub DoCommand(ByVal command As String)

    Function EnabledCommand(ByVal command As String) As Boolean

    Function CheckedCommand(ByVal command As String) As Boolean
End Interface
