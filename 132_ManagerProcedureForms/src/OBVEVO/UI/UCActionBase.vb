' Defines the action model behind menu entries and a user control that shows one. The control
' takes its UIActionBase from DataContext and, on mouse up, passes that action's command string to
' the shared controller. ChooseCommand offers the same dispatch as an ICommand for bindings.
' EmptyUIAction is a separator with no title or command.
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows

Imports OBVEVO.UIBase
Imports OBVEVO.Common.CS.UI.Base

Namespace OBVEVO.UI

Public Class UCActionBase
    Inherits UserControl

    ''' <summary>
    ''' DataContext is converted implicitly, so a UIActionBase must be bound before the control is
    ''' clicked.
    ''' </summary>
    Private ReadOnly Property State As UIActionBase
        Get
            Return DataContext
        End Get
    End Property

    Private Sub Me_MouseUp() Handles Me.MouseUp
        AMABaseController.Instance.DoCommand(State.Command)
    End Sub

End Class

Public Class EmptyUIAction
    Inherits UIActionBase

    Public Sub New()
        MyBase.New(String.Empty, String.Empty, True)
    End Sub
End Class

Public Class UIActionBase
    Inherits NotifyPropertyChanged

    #Region "Свойства"

    Protected _title As String

    Property Title As String
        Get
            Return _title
        End Get
        Set (ByVal value As String)
            _title = value
            OnPropertyChanged("Title")
        End Set
    End Property

    Property Command As String

    Property IsSeparator As Boolean

    ''' <summary>
    ''' Builds a new RelayCommand on each read. It ignores the command parameter and dispatches the
    ''' Command string current at execution time.
    ''' </summary>
    ReadOnly Property ChooseCommand() As ICommand
        Get
            Return New CreditorClaims.RelayCommand(
                Sub(item)
                    AMABaseController.Instance.DoCommand(Command)
                End Sub)
        End Get
    End Property

    #End Region

    #Region "Конструктор"

    Public Sub New(action As OBVEVO.UIBase.Action, Optional separator As Boolean = False)
        Title = action.Title
        Command = action.Command
        IsSeparator = separator
    End Sub

    Public Sub New(actionTitle As String, actionCommand As String, Optional separator As Boolean = False)
        Me.Title = actionTitle
        Me.Command = actionCommand
        IsSeparator = separator
    End Sub

    #End Region

    ''' <summary>
    ''' Empty by default; UCOfflineMenuState calls it on each menu item when it refreshes.
    ''' </summary>
    Public Overridable Sub Refresh()

    End Sub
End Class

End Namespace
