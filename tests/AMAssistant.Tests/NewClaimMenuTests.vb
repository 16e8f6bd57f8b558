Imports OBVEVO.Data
Imports OBVEVO.UIBase
Imports CreditorClaims

''' <summary>
''' The current claims register's "register a claim" button as RegistryController builds it for a
''' restructuring, whose physical debtor has four queues. The controller is joined to the main
''' window's view without its constructor, which registers it with the main window (absent under Mono).
''' </summary>
Public Class NewClaimMenuTests

    Private Class MainView
        Implements IView
        Public Property Controller As IController Implements IView.Controller
        Public Property State As IState Implements IView.State
    End Class

    <Fact>
    Public Sub ARestructuringsNewClaimButtonOffersItsFourQueues()
        Dim main As New MainView()
        Dim workspace As New WorkspaceState(main)
        workspace.ProcedureID = DBCommon.GetGuid(DBCommon.ManagerProcedureType.DebtRestructuring)
        Dim controller = CType(Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(RegistryController)), RegistryController)
        GetType(AMABaseController).GetField("pView", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(controller, main)
        main.Controller = controller
        Dim previous = RegistryController.RegistryCurControllerInstance
        RegistryController.RegistryCurControllerInstance = controller
        Try
            Dim menu = RegistryController.Actions2.NewClaimMenu(ObjectKind.Physical)
            Assert.Equal({"NewClaim1", "NewClaim2", "NewClaim3", "NewClaim4"}, menu.PrSubAction.Select(Function(a) a.Command))
        Finally
            RegistryController.RegistryCurControllerInstance = previous
        End Try
    End Sub
End Class
