Imports OBVEVO

Namespace ManagerProcedureForms
''' <summary>
''' Menu counterpart of CommandTask with the same visibility and enable rules but without bold
''' styling.
''' </summary>
Public Class CommandMenuItem
    Inherits Xceed.SmartUI.Controls.MenuBar.MenuItem

    Private mDisplay As RegistrationMode           ' свойство доступности по раздел-процедура
    Private mCommand As String           ' свойство команда
    Private mActionType As UIBase.ActionTypes  ' тип действия

    Public _sections() As String  ' секции для которых не показывается задача

#Region " Конструктор "
    ''' <summary>
    ''' Конструктор на основании
    ''' </summary>
    ''' <param name="node"></param>
    Public Sub New(ByVal node As ActionNode)
        ' Unlike CommandTask, no default font is set here.
        mDisplay = node.Parent
        _sections = node.Arguments

        Text = node.Command.Title
        mCommand = node.Command.Command
        mActionType = node.Command.ActionType


    End Sub

#End Region

#Region "Свойства"
    ''' <summary> Состояние программы </summary>
    Protected ReadOnly Property AMAState() As WorkspaceState
        Get
            Return DirectCast(UIBase.AMABaseController.Instance, MainController).AMAState
        End Get
    End Property

    ''' <summary> Элемент-раздел в который входит задачка </summary>
    Public ReadOnly Property Parent() As SectionGroup
        Get
            ' The item sits under a menu tool, which sits under a SectionGroup.
            Return CType(ParentItem.ParentItem, SectionGroup)
        End Get
    End Property

    ''' <summary> Панель управления на котором размещается задачка </summary>
    Public ReadOnly Property ParentPanel() As SectionPanel
        Get
            Return Parent.Parent
        End Get
    End Property

#End Region

#Region "Выполняется команда"

    ''' <summary>
    ''' Unlike CommandTask, there is no EnabledCommand check for Acces items.
    ''' </summary>
    Private Sub OnClick(ByVal sender As Object, ByVal e As Xceed.SmartUI.SmartItemClickEventArgs) Handles Me.Click
        If mActionType <> UIBase.ActionTypes.Acces AndAlso Not Parent.IsActive Then
            Parent.ExecuteCommand()
        End If
        ExecuteCommand(mCommand)


    End Sub

    ''' <summary>Выполняется команда</summary>
    ''' <param name="command">команда</param>
    Public Sub ExecuteCommand(ByVal command As String)
        Cursor = Cursors.WaitCursor
        If Parent.Controller Is Nothing Then
            UIBase.AMABaseController.Instance.DoCommand(command)
        Else
            Parent.Controller.DoCommand(command)
        End If
        Cursor = Cursors.Default
    End Sub

#End Region

#Region " Активность задачек "

    ''' <summary> Доступность процедуры </summary>
    Private ReadOnly Property GetEnableProc() As Boolean
        Get
            Return AMAState.IsProcedureSelect
        End Get
    End Property

    ''' <summary> Доступность по Раздел/группа </summary>
    Private ReadOnly Property GetEnableGroup() As Boolean
        Get
            ' Если подразделу не выполнено условие на режим работы,
            'то серым становиться всё управление в целом, а не задачки
            ' Если режим не открыт, то нет смысла проверять активность задачек
            If Not Parent.IsActive OrElse (AMAState.ContentView Is Nothing AndAlso _
                    Not (TypeOf UIBase.AMABaseController.Instance Is SectionController)) Then
                Return False
            End If
            Return UIBase.AMABaseController.Instance.EnabledCommand(mCommand)
        End Get
    End Property

    ''' <summary> Переключатель доступности </summary>
    Private Sub EnableControl()
        Select Case mDisplay
            Case RegistrationMode.Always
                Enabled = True
            Case RegistrationMode.Proc
                Enabled = GetEnableProc
            Case RegistrationMode.Group
                Enabled = GetEnableGroup
            Case RegistrationMode.ProcOrGroup
                Enabled = (GetEnableGroup OrElse GetEnableProc)
        End Select
    End Sub

    Private Sub TextStyle()
        ' Throws if ParentItem is not a MenuTool. Tag is set only when the menu tool's text equals
        ' this item's text.
        If CType(ParentItem, Xceed.SmartUI.Controls.ToolBar.MenuTool).Text = Text Then
            CType(ParentItem, Xceed.SmartUI.Controls.ToolBar.MenuTool).Tag = Text
        End If
    End Sub

    ''' <summary>
    ''' Переключатель видимости задачек в зависимости от секции 
    ''' </summary>
    Public Sub UpdateVisibility()
        ' A hidden item returns early, so Enabled and the parent Tag keep their previous values.
        If Not _sections Is Nothing AndAlso Array.IndexOf(_sections, AMAState.CurrentSection) <> -1 Then
            Visible = False
            Return
        End If
        Visible = True
        EnableControl()
        TextStyle()
    End Sub
#End Region


End Class
End Namespace
