' Drives the builder-debtor registry grid. It decides which commands are enabled or checked from
' AMAState and the persisted archive setting, runs the few commands it handles itself, and passes
' the rest to GridViewBase. Each command is a string id, and the shared Action objects in
' RegistryActions carry the same ids, so a button or menu item ends up in EnabledCommand and then
' DoCommand. Derived controllers reuse ShowArchive, HideArchive and the action set, and each
' constructed instance is recorded in a shared field.
Imports OBVEVO.Common
Imports OBVEVO.UIBase
Imports GARTARO.UserPermission
Imports GARTARO.Common.CS

Namespace CreditorClaims
    Public Class RegistryBuildingsController
        Inherits GridViewBase

        Dim g_Logger As log4net.ILog = log4net.LogManager.GetLogger("RegistryBuildingsController")

#Region "Constructor"
        ''' <summary>
        ''' Shared across all instances. Each constructor overwrites it, so it holds the most
        ''' recently constructed controller, including a derived one, because the base constructor
        ''' runs first.
        ''' </summary>
        Private Shared _controller As RegistryBuildingsController = Nothing
        Public Sub New(ByVal view As IView)
            MyBase.New(view)
            _controller = Me
        End Sub

#End Region

#Region "Реализация слоя управления"

        Public Shared Property RegistryBuildingsControllerInstance() As RegistryBuildingsController
            Get
                Return _controller
            End Get
            Set(ByVal Value As RegistryBuildingsController)
                _controller = Value
            End Set
        End Property

        ''' <summary>
        ''' The constructor already stores the new instance, so the assignment here repeats it; the
        ''' net effect is one fresh controller held in the shared field.
        ''' </summary>
        Public Shared Sub CreateInstance(ByVal view As IView)
            _controller = New RegistryBuildingsController(view)
        End Sub

#End Region

#Region "Base class override"
        Public Overrides Function EnabledCommand(ByVal command As String) As Boolean
            ' Every command listed below starts from whether the current debtor is a builder, so
            ' on a non-builder debtor they are all disabled.
            Dim enabled As Boolean = AMAState.IsBuilderDeptor

            Select Case command
                ' ShowArch and HideArch exclude each other. With the builder flag set and
                ' ARegistryBShowArch False, ShowArch is enabled and HideArch is disabled; flipping
                ' the setting swaps them.
                Case "ShowArch" : enabled = enabled AndAlso Not Settings.Instance.ARegistryBShowArch
                Case "HideArch" : enabled = enabled AndAlso Settings.Instance.ARegistryBShowArch
                ' Empty case: these commands are enabled exactly when the debtor is a builder,
                ' with no further condition.
                Case "PrintRegistryBuildings", "GridSettingsMenu", "ImportFromClipboard", "OpenImportTemplate"
                ' Unknown commands return the base class answer directly and skip the builder
                ' check.
                Case Else
                    Return MyBase.EnabledCommand(command)
            End Select
            Return enabled
        End Function

        Public Overrides Function CheckedCommand(ByVal command As String) As Boolean
            Select Case command
                Case "RegistryObjectBuildingsSection"
                    ' The three section commands act as a radio group: only the one whose name
                    ' equals the stored section key is checked.
                    Return AMAState.RegistryClaimBuildingsSectionKey = "RegistryObjectBuildingsSection"
                Case "RegistryClaimBuildingsSection"
                    Return AMAState.RegistryClaimBuildingsSectionKey = "RegistryClaimBuildingsSection"
                Case "RegistryCreditorBuildingsSection"
                    Return AMAState.RegistryClaimBuildingsSectionKey = "RegistryCreditorBuildingsSection"
                Case "ShowArch"
                    ' The archive pair mirrors the setting, so exactly one of the two shows as
                    ' checked.
                    Return Settings.Instance.ARegistryBShowArch
                Case "HideArch"
                    Return Not Settings.Instance.ARegistryBShowArch
                Case Else
                    Return MyBase.CheckedCommand(command)
            End Select
        End Function

        Public Overrides Sub DoCommand(ByVal command As String)
            ' Disabled commands are ignored silently. The check goes through the overridable
            ' EnabledCommand, so a derived controller can tighten it.
            If EnabledCommand(command) Then
                GAppContext.Instance.MainForm.Cursor = Cursors.WaitCursor

                Try
                    Select Case command
                        Case "ServiceInstruction"
                            ' Opens the registry help URL with the system's default handler.
                            Process.Start(Interop.Instruction.InstructionUrlHelper.GetUrl(Interop.Instruction.InstructionUrlIds.Registry))
                        Case "PrintRegistryBuildings" : PrintDocument()
                        ' ShowArch and HideArch are not routed here. They fall through to the base
                        ' class unless a derived controller handles them.
                        Case Else
                            MyBase.DoCommand(command)
                    End Select
                Catch ex As Exception
                    ' A handler exception is shown to the user and not rethrown, so callers of
                    ' DoCommand never see it.
                    Alert.ShowErrorBox(ex)
                Finally
                    GAppContext.Instance.MainForm.Cursor = Cursors.Default
                End Try
            End If
        End Sub

        Public Shared ReadOnly Property PanelActions() As MenuItem2()
            Get
                Return New MenuItem2() {}
            End Get
        End Property

        Public Overrides ReadOnly Property PrintActions() As Action()
            Get
                ' The print menu offers only the generic grid report; registry printing goes
                ' through the PrintRegistryBuildings command.
                Return New Action() {ActionDefinitions.GridReportAction}
            End Get
        End Property
#End Region
#Region "Действия, править далее"
        Private Sub PrintDocument()
            Try
                ' In enterprise mode, printing requires the Create right for the employer
                ' operation. Without it, the user is warned and nothing prints.
                If Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, AMAState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
                    Alert.Warning(AMAState.MainForm, PermissionChecker.NotEnoughEmplAccessLevel())
                    Return
                End If
            Catch ex As Exception
                g_Logger.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
            End Try

            RegistryBuildingPrinter.PrintRegistryBuilding(AMAState.ManProcId, WorkspaceState.CurrentManagerId, AMAState.ProcedureID, AMAState.DebtorID, AMAState.MainForm)
        End Sub

        Protected Sub ShowArchive()
            ' The setting changes before the refresh, so the reload uses the new archive filter
            ' and the ShowArch/HideArch states swap.
            Settings.Instance.ARegistryBShowArch = True
            ' The refresh goes back through DoCommand, so it is also subject to EnabledCommand and
            ' to the same error box.
            DoCommand("Refresh")
        End Sub

        Protected Sub HideArchive()
            Settings.Instance.ARegistryBShowArch = False
            DoCommand("Refresh")
        End Sub

#End Region

#Region "Classes RegistryActions"


        ''' <summary>
        ''' Shared action definitions for the registry toolbars and menus. The first argument of
        ''' each action is the command id that EnabledCommand, CheckedCommand and DoCommand match
        ''' against.
        ''' </summary>
        Public Class RegistryActions
            Public Shared PrintBuildings As Action = New ActionToolbar("PrintRegistryBuildings", "Печать реестра", "TPrint.png") With {.IsVisibleText = True}
            Public Shared ShowArchive As Action = New Action("ShowArch", "Показывать архивные записи", String.Empty, ActionTypes.Checked)
            Public Shared ImportFromClipboard As Action = New Action("ImportFromClipboard", "Импорт требований из буфера обмена", String.Empty)
            Public Shared HideArchive As Action = New Action("HideArch", "Скрывать архивные записи", String.Empty, ActionTypes.Checked)
            Public Shared OpenImportTemplate As Action = New Action("OpenImportTemplate", "Открыть образец файла для импорта", String.Empty)

            Public Shared NewBuilding As Action = New ActionToolbar(RegistryCommandNames.NewBuildingCommand, "Добавить объект", "TAddButton.png") With {.IsAdd = True, .IsVisibleText = True}
            Public Shared ShowBuildingProps As Action = New Action(RegistryCommandNames.ShowBuildingPropsCommand, "Свойства", "TOpenInfo.png")
            Public Shared DeleteBuilding As Action = New ActionToolbar(RegistryCommandNames.DeleteBuildingCommand, "Удалить", "TDelete.png") With {.IsVisibleText = True}

            'Кнопки для управления реестром требований
            Public Shared NewClaim As Action = New ActionToolbar(RegistryCommandNames.NewClaimCommand, "Зарегистрировать требование", "TAddButton.png") With {.IsAdd = True, .IsVisibleText = True}
            Public Shared RepaymentByBuilding As Action = New Action(RegistryCommandNames.RepaymentByBuildingCommand, "По выбранному объекту строительства", String.Empty)
            Public Shared RepaymentSelected As Action = New Action(RegistryCommandNames.RepaymentSelectedCommand, "Выбранные из списка", String.Empty)
            ''' <summary>
            ''' Uses the same command id as RepaymentSelected, so both raise the same command and
            ''' differ only in caption.
            ''' </summary>
            Public Shared RepaymentClaims As Action = New Action(RegistryCommandNames.RepaymentSelectedCommand, "Погасить требования", String.Empty)
            Public Shared ClaimProps As Action = New Action(RegistryCommandNames.ClaimPropsCommand, "Свойства", "TOpenInfo.png")
            Public Shared DeleteClaim As Action = New ActionToolbar(RegistryCommandNames.DeleteClaimCommand, "Удалить", "TDelete.png") With {.IsVisibleText = True}
            Public Shared CloneClaim As Action = New ActionToolbar(RegistryCommandNames.CloneClaimCommand, "Клонировать", "TCopy.png") With {.IsVisibleText = True}
            Public Shared MoveClaim As Action = New Action(RegistryCommandNames.MoveClaimCommand, "Перенести требование в реестр требований кредиторов", String.Empty)
            Public Shared SetClaimGroup As Action = New Action(RegistryCommandNames.SetClaimGroupCommand, "Сделать совместным требованием", String.Empty)

            'Кнопки для управления реестром кредиторов
            Public Shared CreditorProps As Action = New Action(RegistryCommandNames.CreditorPropsCommand, "Свойства", "TOpenInfo.png")
            Public Shared DeleteCreditor As Action = New ActionToolbar(RegistryCommandNames.DeleteCreditorCommand, "Удалить", "TDelete.png") With {.IsVisibleText = True}
            Public Shared CreditorCard As Action = New Action(RegistryCommandNames.CreditorCardCommand, "Карта кредитора", String.Empty)

            Public Shared ObjectBuildingsSection As Action = New Action("RegistryObjectBuildingsSection", "Список по объектам строительства", "builders_list.png", ActionTypes.Checked)
            Public Shared ClaimBuildingsSection As Action = New Action("RegistryClaimBuildingsSection", "Список по требованиям", "claim-list.png", ActionTypes.Checked)
            Public Shared CreditorBuildingsSection As Action = New Action("RegistryCreditorBuildingsSection", "Список по кредиторам", "creditor-list.png", ActionTypes.Checked)

            ''' <summary>
            ''' Shared fields are initialized in declaration order. This menu can reference
            ''' ShowArchive and the other items only because they are declared above it; moved
            ''' higher, it would hold Nothing entries.
            ''' </summary>
            Public Shared ObjectsOtherMenu As ActionToolbar = New ActionToolbar("OtherMenu", "Ещё", String.Empty, ActionTypes.Menu, {ShowArchive, HideArchive, MoveClaim, ImportFromClipboard, OpenImportTemplate}) With {.IsVisibleText = True}

            ''' <summary>
            ''' Has the same menu id and archive/import items as the objects menu, with CreditorCard
            ''' in place of MoveClaim.
            ''' </summary>
            Public Shared CreditorsOtherMenu As ActionToolbar = New ActionToolbar("OtherMenu", "Ещё", String.Empty, ActionTypes.Menu, {ShowArchive, HideArchive, CreditorCard, ImportFromClipboard, OpenImportTemplate}) With {.IsVisibleText = True}
        End Class

#End Region

    End Class
End Namespace
