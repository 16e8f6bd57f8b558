Namespace OBVEVO.UI
Partial Public Class PanelManagerTaskList

    ''' <summary>
    ''' Created together with the panel. The same instance is hosted by Grid_Loaded and called by
    ''' every other method.
    ''' </summary>
    Private _ucManagerTodoList As New CreditorClaims.uc_TodoList_full

    Private Sub CollapsePanel_Click(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        Collapse()
    End Sub

    Private Sub View_MouseUpdate(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        OBVEVO.UIBase.AMABaseController.Instance.DoCommand("ServiceUpdateManagerTaskPanel")
    End Sub

    Public Sub LoadTaskListView()
        Me._ucManagerTodoList.LoadTaskList()
    End Sub

    Public Sub DoUpdateManagerTaskList(key As String, value As Integer)
        ' When the browser has no document yet, the task list is loaded first, so that
        ' InvokeScript has a page to run in.
        If IsNothing(_ucManagerTodoList.wbTasksList.Document) Then Me._ucManagerTodoList.LoadTaskList()
        Me._ucManagerTodoList.wbTasksList.Document.InvokeScript("doUpdateManagerTaskList", New Object() {key, value})
    End Sub

    Public Sub Expand()
        Me.ManagerTaskListControls.Height = New System.Windows.GridLength(74)
    End Sub

    ''' <summary>
    ''' Unlike HideManagerTaskListControls, this also sends CollapseManagerTaskListPanel to the
    ''' controller.
    ''' </summary>
    Public Sub Collapse()
        Me.ManagerTaskListControls.Height = New System.Windows.GridLength(0)
        OBVEVO.UIBase.AMABaseController.Instance.DoCommand("CollapseManagerTaskListPanel")
    End Sub

    Public Sub HideManagerTaskListControls()
        Me.ManagerTaskListControls.Height = New System.Windows.GridLength(0)
    End Sub

    Private Sub Grid_Loaded(sender As Object, e As System.Windows.RoutedEventArgs)
        Me.whTaskList.Child = Me._ucManagerTodoList
    End Sub

    Private Sub ManagerTaskList_SizeChanged(sender As Object, e As System.Windows.SizeChangedEventArgs)

    End Sub
End Class
End Namespace
