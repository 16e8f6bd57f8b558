' A WPF panel that hosts the Windows Forms task-list control and drives it. It routes update,
' collapse and refresh requests both ways between the embedded page and the main controller. The
' hosted control is created with the panel and attached to whTaskList only when the grid loads.
' The height of the ManagerTaskListControls row is what shows or hides the panel's controls.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Forms.Integration
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports OBVEVO.UIBase

Namespace OBVEVO.UI
Public Class PanelManagerTaskList

#Region "Fields"

    ''' <summary>
    ''' Created eagerly so LoadTaskListView and DoUpdateManagerTaskList can reach it before the grid
    ''' has loaded.
    ''' </summary>
    Private _ucManagerTodoList As ManagerProcedureForms.ManagerTaskListControl = New ManagerProcedureForms.ManagerTaskListControl()

#End Region

#Region "ctor"

    Public Sub New()
        InitializeComponent()
    End Sub

#End Region

#Region "private implementation"

    Private Sub CollapsePanel_Click(sender As Object, e As MouseButtonEventArgs)
        Collapse()
    End Sub

    Private Sub View_MouseUpdate(sender As Object, e As MouseButtonEventArgs)
        ' Refresh is delegated to the controller's "ServiceUpdateManagerTaskPanel" command rather
        ' than done here.
        AMABaseController.Instance.DoCommand("ServiceUpdateManagerTaskPanel")
    End Sub

#End Region

#Region "Procedures"

    Public Sub LoadTaskListView()
        _ucManagerTodoList.NavigateToTaskList()
    End Sub

    Public Sub DoUpdateManagerTaskList(taskId As String, taskState As Integer)
        ' If no page has loaded yet, the task list is navigated to before the script call so there
        ' is a document to run it in.
        If IsNothing(_ucManagerTodoList.wbTasksList.Document) Then _ucManagerTodoList.NavigateToTaskList()
        ' Calls the page's doUpdateManagerTaskList script function with the task id and its new
        ' state as arguments.
        _ucManagerTodoList.wbTasksList.Document.InvokeScript("doUpdateManagerTaskList", New Object() {taskId, taskState})
    End Sub

    ''' <summary>
    ''' Процедура разворачивания панели задач
    ''' </summary>
    Public Sub Expand()
        ' The controls row is given a fixed 74-unit height.
        ManagerTaskListControls.Height = New GridLength(74)
    End Sub

    ''' <summary>
    ''' Процедура сворачивания панели задач
    ''' </summary>
    Public Sub Collapse()
        ManagerTaskListControls.Height = New GridLength(0)
        ' Unlike HideManagerTaskListControls, collapsing also tells the controller so the rest of
        ' the layout can react.
        AMABaseController.Instance.DoCommand("CollapseManagerTaskListPanel")
    End Sub

    ''' <summary>
    ''' Процедура скрытия панели задач
    ''' </summary>
    Public Sub HideManagerTaskListControls()
        ManagerTaskListControls.Height = New GridLength(0)
    End Sub

#End Region

    Private Sub Grid_Loaded(sender As Object, e As RoutedEventArgs)
        ' The Windows Forms list is attached to its host only once the grid has loaded.
        whTaskList.Child = _ucManagerTodoList
    End Sub

    Private Sub ManagerTaskList_SizeChanged(sender As Object, e As SizeChangedEventArgs)

    End Sub

End Class
End Namespace
