' Builds the navigation entries of a section task pane from MenuItem2 descriptions: NavigationTask
' is a task link with an icon and NavigationMenuItem is an entry inside a menu tool. A click on
' either may first run the command of its SectionGroup and then runs its own command, through the
' group's Controller when one is set and otherwise through the global AMABaseController.Instance.
' RefreshVisibility is the per-refresh hook. It hides an entry whose section list does not contain
' WorkspaceState.CurrentSection, and otherwise recomputes Enabled from the entry's
' ActionVisibility rule. It also sets the task's bold or regular font, or records the menu tool's
' caption.
Imports OBVEVO.UIBase
Imports OBVEVO.UIBase.ActionTypes

Imports Xceed.SmartUI.Controls.ExplorerTaskPane
Imports Xceed.SmartUI.Controls.MenuBar
Imports Xceed.SmartUI

Namespace CreditorClaims
Public Class NavigationTask
    Inherits Xceed.SmartUI.Controls.ExplorerTaskPane.Task

    Private accessType As ActionVisibility
    Private action As String
    Private acType As ActionTypes
    ''' <summary>
    ''' Sections in which the entry is shown, taken from MenuItem2.Parameters; Nothing means the
    ''' entry is shown in every section.
    ''' </summary>
    Public _sections() As String
    Private components As System.ComponentModel.IContainer
    ''' <summary>
    ''' Chains to the default constructor so the Tahoma font is set before the command data is
    ''' copied in.
    ''' </summary>
    Public Sub New(ByVal tsk As MenuItem2)
        Me.New()
        accessType = tsk.Access
        _sections = tsk.Parameters
        Me.Text = tsk.Command.Title
        Me.Image = OBVEVO.UIBase.IconList.GetImage(tsk.Command.ImageName)
        action = tsk.Command.Command
        acType = tsk.Command.ActionType
    End Sub

    ' конструктор по умолчанию 
    Public Sub New()
        WinAttributes()
    End Sub
    <System.Diagnostics.DebuggerStepThrough()> Private Sub WinAttributes()
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
    End Sub

    ' Handles clean up for Me control.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Not components Is Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' AMABaseController.Instance must be a MainController, or CType throws
    ''' InvalidCastException.
    ''' </summary>
    Protected ReadOnly Property AMAState() As WorkspaceState
        Get
            Return CType(AMABaseController.Instance, MainController).AMAState
        End Get
    End Property

#Region "свойства"

    ''' <summary>
    ''' The task must sit directly under a SectionGroup: any other parent makes DirectCast throw,
    ''' and no parent makes every later Parent.IsActive call fail with a null reference.
    ''' </summary>
    Public ReadOnly Property Parent() As SectionGroup
        Get
            Return DirectCast(MyBase.ParentItem, SectionGroup)
        End Get
    End Property

    Public ReadOnly Property ParentPanel() As SectionTaskPane
        Get
            Return Me.Parent.Parent
        End Get
    End Property

#End Region

#Region " Скрытые реализации "

    ''' <summary>
    ''' Widens the measured size by one pixel, so a base size of 120x18 becomes 121x18; the height
    ''' is unchanged.
    ''' </summary>
    Protected Overrides Function CalculateSize(ByVal g As Drawing.Graphics, ByVal font As Drawing.Font, ByVal format As Drawing.StringFormat) As Drawing.Size
        Dim size As Drawing.Size = MyBase.CalculateSize(g, font, format)
        Return New Drawing.Size(size.Width + 1, size.Height)
    End Function
    ' обработка клика
    Private Sub task_Click(ByVal sender As Object, ByVal e As Xceed.SmartUI.SmartItemClickEventArgs) Handles Me.Click
        ' For a non-group action, the group's own command runs first when the group is not active,
        ' and this task's command runs afterwards.
        If Me.acType <> AMAGroup AndAlso Not Me.Parent.IsActive Then Me.Parent.ExecuteCommand()
        ' For a group action, the group command runs only when the controller reports this action
        ' as disabled.
        If Me.acType = AMAGroup Then
            If Not AMABaseController.Instance.EnabledCommand(Me.action) Then Me.Parent.ExecuteCommand()
        End If
        ExecuteCommand(Me.action)
    End Sub

#End Region

#Region " функциональные методы "

    ''' <summary>
    ''' Routes the command to the group's own controller when it has one, otherwise to the global
    ''' controller; the wait cursor shows only for the duration of DoCommand.
    ''' </summary>
    Public Sub ExecuteCommand(ByVal comId As String)
        Cursor = Cursors.WaitCursor
        If Not Me.Parent.Controller Is Nothing Then
            Me.Parent.Controller.DoCommand(comId)
        Else
            AMABaseController.Instance.DoCommand(comId)
        End If
        Cursor = Cursors.Default
    End Sub
    ''' <summary>
    ''' Shared by every instance, so switching fonts never allocates a new Font and instances never
    ''' own these objects.
    ''' </summary>
    Private Shared ReadOnly regularTaskFont As New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
    Private Shared ReadOnly boldTaskFont As New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
    Public Sub ApplyRegularFont()
        Me.Font = regularTaskFont
    End Sub
    Public Sub ApplyBoldFont()
        Me.Font = boldTaskFont
    End Sub

    Private Sub PrepareToolItem()
        ' Bold marks the command the controller reports as checked, and only while its group is
        ' active.
        If Me.Parent.IsActive AndAlso AMABaseController.Instance.CheckedCommand(Me.action) Then
            ApplyBoldFont()
        Else
            ApplyRegularFont()
        End If
    End Sub

    'доступ-ность меню по признаку выделения процедуры
    Private ReadOnly Property GetEnableProc() As Boolean
        Get
            Return AMAState.IsProcedureSelect
        End Get
    End Property
    'доступ-ность меню по активности группы
    Private ReadOnly Property GetEnableGroup() As Boolean
        Get
            ' Group-based enabling needs an active group and either a content view or a
            ' TemplateSectionController; only then does the controller decide, otherwise the
            ' result is False.
            If Me.Parent.IsActive Then
                If Not AMAState.ContentView Is Nothing OrElse TypeOf AMABaseController.Instance Is TemplateSectionController Then
                    Return AMABaseController.Instance.EnabledCommand(Me.action)
                End If
            End If
            Return False
        End Get
    End Property
    Private Sub SetEnableInterface()
        ' A value outside these four cases leaves Enabled as it was.
        Select Case Me.accessType
            Case ActionVisibility.Always
                Me.Enabled = True
            Case ActionVisibility.Proc
                Me.Enabled = GetEnableProc
            Case ActionVisibility.Group
                Me.Enabled = GetEnableGroup
            Case ActionVisibility.ProcOrGroup
                Me.Enabled = GetEnableProc OrElse GetEnableGroup
        End Select
    End Sub
    Public Sub RefreshVisibility()
        ' Example: with sections {"A","B"} and current section "C", IndexOf returns -1 and the
        ' task is hidden; with Nothing, the task is always shown and refreshed.
        If Not _sections Is Nothing AndAlso Array.IndexOf(_sections, AMAState.CurrentSection) = -1 Then
            Visible = False
        Else
            Visible = True
            PrepareToolItem()
            SetEnableInterface()
        End If
    End Sub

#End Region

End Class

''' <summary>
''' Menu-bar counterpart of NavigationTask with the same enabling rules, but without an icon or bold
''' highlighting, and with no enabled-check for group actions on click.
''' </summary>
Public Class NavigationMenuItem
    Inherits Xceed.SmartUI.Controls.MenuBar.MenuItem

    Private accessType As ActionVisibility
    Private action As String
    Private acType As ActionTypes

    Public _sections() As String
    Public Sub New(ByVal tsk As MenuItem2)
        MyBase.New()
        accessType = tsk.Access
        _sections = tsk.Parameters
        Me.Text = tsk.Command.Title
        action = tsk.Command.Command
        acType = tsk.Command.ActionType
    End Sub

    ''' <summary>
    ''' Same cast as in NavigationTask: the global controller must be a MainController.
    ''' </summary>
    Protected ReadOnly Property AMAState() As WorkspaceState
        Get
            Return CType(AMABaseController.Instance, MainController).AMAState
        End Get
    End Property

#Region "свойства"

    Public ReadOnly Property Parent() As SectionGroup
        Get
            ' The item sits inside a menu tool, so the SectionGroup is two levels up, at the
            ' grandparent.
            Return DirectCast(MyBase.ParentItem.ParentItem, SectionGroup)
        End Get
    End Property

    Public ReadOnly Property ParentPanel() As SectionTaskPane
        Get
            Return Me.Parent.Parent
        End Get
    End Property

#End Region

#Region " Скрытые реализации "

    ' обработка клика
    Private Sub mTool_Click(ByVal sender As Object, ByVal e As Xceed.SmartUI.SmartItemClickEventArgs) Handles Me.Click
        If Not Me.acType = AMAGroup AndAlso Not Me.Parent.IsActive Then Me.Parent.ExecuteCommand()
        ExecuteCommand(Me.action)
    End Sub

#End Region

#Region " функциональные методы "

    Public Sub ExecuteCommand(ByVal comId As String)

        Cursor = Cursors.WaitCursor
        If Not Me.Parent.Controller Is Nothing Then
            Me.Parent.Controller.DoCommand(comId)
        Else
            AMABaseController.Instance.DoCommand(comId)
        End If
        Cursor = Cursors.Default

    End Sub

    'доступ-ность меню по признаку выделения процедуры
    Private ReadOnly Property GetEnableProc() As Boolean
        Get
            Return AMAState.IsProcedureSelect
        End Get
    End Property
    'доступ-ность меню по активности группы
    Private ReadOnly Property GetEnableGroup() As Boolean
        Get
            If Me.Parent.IsActive Then
                If Not AMAState.ContentView Is Nothing OrElse TypeOf AMABaseController.Instance Is TemplateSectionController Then
                    Return AMABaseController.Instance.EnabledCommand(action)
                End If
            End If
            Return False
        End Get
    End Property
    Private Sub SetEnableMenuItem()
        Select Case accessType
            Case ActionVisibility.Always
                Me.Enabled = True
            Case ActionVisibility.Proc
                Me.Enabled = GetEnableProc
            Case ActionVisibility.Group
                Me.Enabled = GetEnableGroup
            Case ActionVisibility.ProcOrGroup
                Me.Enabled = GetEnableProc OrElse GetEnableGroup
        End Select
    End Sub

    Private Sub SetTextMenu()
        ' When this item's action names the current section, its text is stored in the parent
        ' MenuTool's Tag; that parent must be a MenuTool or CType throws.
        If AMAState.CurrentSection = action Then
            CType(Me.ParentItem, Xceed.SmartUI.Controls.ToolBar.MenuTool).Tag = Me.Text
        End If
    End Sub

    ' доступность визуальных объектов(меню и их подменю)
    Public Sub RefreshVisibility()
        ' если раздел определен и не пренадлежит списку разделов меню то выключить меню иначе включить нужные действия
        If Not _sections Is Nothing AndAlso Array.IndexOf(_sections, AMAState.CurrentSection) = -1 Then
            Visible = False
        Else
            Visible = True
            SetEnableMenuItem()
            SetTextMenu()
        End If
    End Sub
#End Region


End Class

End Namespace
