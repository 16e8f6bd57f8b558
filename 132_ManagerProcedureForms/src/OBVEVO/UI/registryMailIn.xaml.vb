' Code-behind for a menu control that lists registration actions and reacts when one of its items
' is pressed. SetRegistryForm builds the item list when MenuItems is first read. Init builds the
' list and makes the control its own DataContext so that XAML can bind to MenuItems and MenuTitle.
' Refresh drops the list, rebuilds it through the getter, then refreshes each item. On mouse-down,
' the two registration commands open their forms, log a statistic and stop the event. The outcome
' commands only log a statistic and let the event continue.
Imports GARTARO.Common
Imports GARTARO.Data.CS.RegisterInfo.Contollers
Imports GARTARO.Data.CS.RegisterInfo.Models
Imports GARTARO.EFRSB.DB
Imports OBVEVO.Common
Imports OBVEVO.UIBase
Imports Interop.Datamart
Imports AMA.WebForms
Imports ManagerProcedureForms


Namespace OBVEVO.UI
Public Class registryMailIn
    ''' <summary>
    ''' These command keys are shared by SetRegistryForm and the Select Case in
    ''' OnRegisterMenuMouseDown, so both places must change together.
    ''' </summary>
    Const REGISTRY_MAIL = "RegistryMail"
    Const REGISTRY_KOMMERSANT = "RegistryKommersant"


    Private _menuTitle As String
    Public Property MenuTitle() As String
        Get
            Return _menuTitle
        End Get
        Set(ByVal value As String)
            _menuTitle = value
        End Set
    End Property

    Private ReadOnly Property ControllerState() As WorkspaceState
        Get
            ' DirectCast throws InvalidCastException if the shared controller instance is not a
            ' MainController.
            Return DirectCast(AMABaseController.Instance, MainController).AMAState
        End Get
    End Property
    Private ReadOnly Property CurrentSection() As String
        Get
            Return SectionCatalog.GetSectionName(ControllerState.CurrentSection)
        End Get
    End Property


    Private _menuItems As List(Of UIActionBase)
    Public ReadOnly Property MenuItems() As List(Of UIActionBase)
        Get
            ' The list is built on the first read, and again on the first read after Refresh
            ' clears it.
            If _menuItems Is Nothing Then
                SetRegistryForm()
            End If
            Return _menuItems
        End Get
    End Property

    'Обновить
    Public Sub Refresh()
        ' Clearing the list first makes the loop below read MenuItems, which rebuilds a fresh set
        ' of UIAction objects before they are refreshed.
        _menuItems = Nothing

        For Each Item In MenuItems
            Item.Refresh()
        Next
    End Sub

    ''' <summary>
    ''' This replaces any existing list with seven new actions in display order. Each action pairs
    ''' its caption with the command string that the mouse handler matches.
    ''' </summary>
    Public Sub SetRegistryForm()
        _menuItems = New List(Of UIActionBase)


        _menuItems.Add(New UIAction("Регистрация писем", REGISTRY_MAIL))
        _menuItems.Add(New UIAction("Регистрация объявлений в Коммерсантъ", REGISTRY_KOMMERSANT))
        _menuItems.Add(New UIAction("Расход", "RegistryAccountTransactionOutcome"))
        _menuItems.Add(New UIAction("Чек с почты", "RegistryAccountTransactionPostOutcome"))
        _menuItems.Add(New UIAction("Расход с ЕФРСБ", "RegistryAccountTransactionEfrsbOutcome"))
        _menuItems.Add(New UIAction("Расход с Коммерсанта", "RegistryAccountTransactionKommersantOutcome"))
        _menuItems.Add(New UIAction("Прожиточный минимум (массово)", "RegistryMassiveLivingWageRepayments"))
    End Sub


    ''' <summary>
    ''' Shadows hides a base Init of the same name, so a call made through a base-typed reference
    ''' runs the base version instead.
    ''' </summary>
    Public Shadows Sub Init()
        SetRegistryForm()
        DataContext = Me
    End Sub

    Private Sub OnRegisterMenuMouseDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)

        Dim ucMenuItem = TryCast(sender, UCMenuItem)
        If ucMenuItem IsNot Nothing Then

            If ucMenuItem.DataContext IsNot Nothing Then

                Dim currentItem As UIAction = TryCast(ucMenuItem.DataContext, UIAction)
                If currentItem IsNot Nothing Then
                    ' Guid.Empty is passed on when there is no controller state or no current
                    ' user.
                    Dim contactId As Guid = Guid.Empty
                    ' CurrentUser is read through the WorkspaceState type itself, so the
                    ' ControllerState check only confirms that a state object exists.
                    If ControllerState IsNot Nothing AndAlso WorkspaceState.CurrentUser IsNot Nothing Then
                        contactId = WorkspaceState.CurrentUser.Id
                    End If

                    Dim controller = DirectCast(AMABaseController.Instance, MainController)

                    Select Case currentItem.Command
                        Case REGISTRY_MAIL
                            ' Handled, so the item's MouseUp (UCActionBase) does not also send this command to DoCommand, which has no case for it.
                            e.Handled = True
                            RegisterInfoController.OpenForm(New MailInBridge(), contactId, ControllerState.MainForm)
                            controller.DoSendStatisticToDatamart(DMStatisticSections.OpenFormRegisterMail, Nothing)
                        Case REGISTRY_KOMMERSANT
                            e.Handled = True
                            ' When g_IsProPlus is set, the form receives Guid.Empty instead of the
                            ' current manager's id.
                            Dim personId As Guid = If(g_IsProPlus, Guid.Empty, WorkspaceState.CurrentManagerId)
                            RegisterKommersantController.OpenForm(contactId, personId, ControllerState.MainForm)
                            controller.DoSendStatisticToDatamart(DMStatisticSections.OpenFormRegisterKommersant, Nothing)
                        ' The event is not marked handled here, so the item's own mouse handling
                        ' still processes these commands after the statistic is sent.
                        Case "RegistryAccountTransactionOutcome", "RegistryAccountTransactionPostOutcome", "RegistryAccountTransactionEfrsbOutcome", "RegistryAccountTransactionKommersantOutcome"
                            controller.DoSendStatisticToDatamart(DMStatisticSections.RegisterOutcomeFromMainToolbar, Nothing)
                    End Select


                End If
            End If
        End If
    End Sub

End Class

End Namespace
