Imports OBVEVO

Namespace ManagerProcedureForms
''' <summary>  Задачка на панели разделов </summary>
Public Class CommandTask
    Inherits Xceed.SmartUI.Controls.ExplorerTaskPane.Task
    ''' <summary>
    ''' Selects which rule in EnableControl sets Enabled.
    ''' </summary>
    Private mDisplay As RegistrationMode           'флаг отображения задачки в разделах
    Private mCommand As String           'команда выполняемая при вызове задачки
    Private mActionType As UIBase.ActionTypes

    ''' <summary>
    ''' Sections in which the task is hidden. Nothing means it is shown in every section.
    ''' </summary>
    Public _sections() As String  ' секции для которых не показывается задача

#Region " Конструктор "

    ''' <summary>
    ''' Конструктор на основании
    ''' </summary>
    ''' <param name="node"></param>
    Public Sub New(ByVal node As ActionNode)
        ' Sets the default font before the node fields are applied.
        Me.New()

        mDisplay = node.Parent
        _sections = node.Arguments

        Text = node.Command.Title
        Image = UIBase.IconList.GetImage(node.Command.ImageName)
        mCommand = node.Command.Command
        mActionType = node.Command.ActionType

    End Sub

    ''' <summary>
    ''' Конструктор по умолчанию
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        InitializeComponent()
    End Sub
#End Region

#Region " Windows Form Designer generated code "

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Требуется для конструктора форм Windows
    Private components As System.ComponentModel.IContainer

    'Примечание: следующая процедура является обязательной для конструктора форм Windows
    'Для ее изменения используйте конструктор форм Windows.  
    'Не изменяйте ее в редакторе исходного кода.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))

	End Sub

#End Region
#Region "Свойства"
    ''' <summary> Состояние программы </summary>
    Protected ReadOnly Property AMAState() As WorkspaceState
        Get
            ' Throws if the controller instance is not a MainController.
            Return DirectCast(UIBase.AMABaseController.Instance, MainController).AMAState
        End Get
    End Property

    ''' <summary> Элемент-раздел в который входит задачка </summary>
    Public ReadOnly Property Parent() As SectionGroup
        Get
            ' The task must sit directly under a SectionGroup.
            Return CType(ParentItem, SectionGroup)
        End Get
    End Property

    ''' <summary> Панель управления на котором размещается задачка </summary>
    Public ReadOnly Property ParentPanel() As SectionPanel
        Get
            Return Parent.Parent
        End Get
    End Property
#End Region

#Region " Переопределения "
    'события
    ''' <summary> Размер задачки </summary>
    Protected Overrides Function CalculateSize(ByVal g As System.Drawing.Graphics, ByVal itemFont As System.Drawing.Font, ByVal format As System.Drawing.StringFormat) As System.Drawing.Size
        Dim baseSize As System.Drawing.Size = MyBase.CalculateSize(g, itemFont, format)
        Return New System.Drawing.Size(baseSize.Width + 1, baseSize.Height)
    End Function
    ''' <summary> Клик задачки </summary>
    Private Sub OnClick(ByVal sender As Object, ByVal e As Xceed.SmartUI.SmartItemClickEventArgs) Handles Me.Click
        ' For non-Acces tasks, an inactive group runs its own command first.
        If mActionType <> UIBase.ActionTypes.Acces AndAlso Not Parent.IsActive Then
            Parent.ExecuteCommand()
        End If
        ' For Acces tasks, the group command runs only when this command is reported disabled. The
        ' two conditions exclude each other, so it runs at most once.
        If mActionType = UIBase.ActionTypes.Acces AndAlso Not UIBase.AMABaseController.Instance.EnabledCommand(mCommand) Then
            Parent.ExecuteCommand()
        End If
        ExecuteCommand(mCommand)

    End Sub
    ''' <summary>Выполняется команда</summary>
    ''' <param name="command">команда</param>
    Public Sub ExecuteCommand(ByVal command As String)
        Cursor = Cursors.WaitCursor
        ' Without a group controller, the command goes to the global controller.
        If Parent.Controller Is Nothing Then
            UIBase.AMABaseController.Instance.DoCommand(command)
        Else
            Parent.Controller.DoCommand(command)
        End If
        Cursor = Cursors.Default
    End Sub

#End Region

#Region " стиль символа "
    ''' <summary> Нормальный стиль задачки </summary>
    Public Sub SetRegularFont()
		Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
	End Sub
    ''' <summary> стиль задккки </summary>
    Public Sub SetBoldFont()
		Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
	End Sub
    ''' <summary> стиль задачки </summary>
    Private Sub DefStyleSym()
        ' Bold is used only in an active group whose command is checked.
        If Parent.IsActive AndAlso UIBase.AMABaseController.Instance.CheckedCommand(mCommand) Then
            SetBoldFont()
        Else
            SetRegularFont()
        End If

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
        ' Modes not listed here leave Enabled unchanged.
        Select Case mDisplay
            Case RegistrationMode.Always
                Enabled = True
            Case RegistrationMode.Proc
                Enabled = GetEnableProc
            Case RegistrationMode.Group
                Enabled = GetEnableGroup
            Case RegistrationMode.ProcOrGroup
                ' The group check runs first, and the procedure check runs only when the group
                ' check is false.
                Enabled = (GetEnableGroup OrElse GetEnableProc)
        End Select
    End Sub

    ''' <summary> Переключатель стиля задачек </summary>
    Public Sub UpdateVisibility()
        ' A hidden task returns early, so its font and Enabled keep their previous values.
        If Not _sections Is Nothing AndAlso Array.IndexOf(_sections, AMAState.CurrentSection) <> -1 Then
            Visible = False
            Return
        End If
        Visible = True
        DefStyleSym()
        EnableControl()
    End Sub

#End Region

End Class
End Namespace
