Imports System.Reflection
Imports System.Runtime.Serialization
Imports CreditorClaims
Imports GARTARO.Common.CS
Imports GARTARO.Domain
Imports ManagerProcedureForms
Imports OBVEVO.UIBase
Imports OBVEVO.WebForms

''' <summary>
''' A page's question whether the current user may run an operation (IUserPermissionChecker) in the editions
''' with project groups: an employee of the procedure's group may delete, but not run a leader's operation.
''' </summary>
Public Class PagePermissionTests
    Private Const EmployeeAccessLevel As Integer = 3
    Private ReadOnly _group As New ProjectGroup() With {.Id = 1, .Title = "Группа"}

    Public Sub New()
        WorkspaceState.CurrentUser = New User() With {.Id = Guid.NewGuid(), .UserRoles = New List(Of ProjectGroupUserRole) From {
            New ProjectGroupUserRole() With {.ProjectGroup = _group, .Role = New Role() With {.AccessLevel = EmployeeAccessLevel}}}}
    End Sub

    ''' <summary>A section's controller over a view whose state has the procedure's group, made as MainWindowTests does.</summary>
    Private Function NewController(Of T As MainController)() As T
        Dim view As New BaseView()
        Dim state As New WorkspaceState(view) With {.ProjectGroup = _group}
        Dim controller = CType(FormatterServices.GetUninitializedObject(GetType(T)), T)
        GetType(AMABaseController).GetField("pView", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(controller, view)
        view.Controller = controller
        Return controller
    End Function

    <Fact>
    Public Sub TheFinancialAnalysisPageIsAnsweredForTheOperationItNames()
        FinancialAnalysisController.FAControllerInstance = NewController(Of FinancialAnalysisController)()
        OBVEVO.Common.Common.g_IsEnterprise = True
        Try
            Dim page As IUserPermissionChecker = New App.Payments.FinanalizWebBridge()
            Assert.True(page.IsOperationAvailable(AppCommands.CommonEmployer.Delete))
            Assert.False(page.IsOperationAvailable(AppCommands.CommonLeader.Delete))
        Finally
            OBVEVO.Common.Common.g_IsEnterprise = False
            FinancialAnalysisController.FAControllerInstance = Nothing
            WorkspaceState.CurrentUser = Nothing
        End Try
    End Sub

    <Fact>
    Public Sub ThePlanningPageIsAnsweredForTheOperationItNames()
        Dim instance = GetType(AMABaseController).GetField("m_Inst", BindingFlags.NonPublic Or BindingFlags.Static)
        instance.SetValue(Nothing, NewController(Of MainController)())
        OBVEVO.Common.Common.g_IsProPlus = True
        Try
            Dim page As IUserPermissionChecker = New BackgroundTasks.SchedulerView()
            Assert.True(page.IsOperationAvailable(AppCommands.CommonEmployer.Delete))
            Assert.False(page.IsOperationAvailable(AppCommands.CommonLeader.Delete))
        Finally
            OBVEVO.Common.Common.g_IsProPlus = False
            instance.SetValue(Nothing, Nothing)
            WorkspaceState.CurrentUser = Nothing
        End Try
    End Sub
End Class
