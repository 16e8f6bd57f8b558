' Builds a fixed menu of registry actions for a WPF view and routes clicks on those items by
' command string, either opening a registration form or only logging a statistics event. Init
' fills the list and makes the control its own DataContext so bindings can reach MenuItems.
' Refresh discards the list and lets the lazy getter rebuild it. Workspace state is read from the
' main controller singleton on every access. Three value converters map booleans to Visibility and
' strings to an emptiness flag.
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Input
Imports GARTARO.Data.CS.RegisterInfo.Contollers
Imports GARTARO.Data.CS.RegisterInfo.Models
Imports Interop.Datamart
Imports AMA.SupportResources
Imports AMA.UIBase
Imports CreditorClaims
Imports OBVEVO.UIBase

Namespace OBVEVO.UI


Partial Public Class registryMailIn

    ''' <summary>
    ''' These command keys are shared by SetRegistryForm and the Select Case in
    ''' OnRegisterMenuMouseDown, so changing one without the other leaves a menu item with no
    ''' branch.
    ''' </summary>
    Private Const REGISTRY_MAIL = "RegistryMail"
    Private Const REGISTRY_KOMMERSANT = "RegistryKommersant"

    Private _menuTitle As String

    Public Property MenuTitle As String
        Set(ByVal value As String)
            _menuTitle = value
        End Set
        Get
            Return _menuTitle
        End Get
    End Property

    ''' <summary>
    ''' Casts the singleton on every read, so it throws InvalidCastException if the instance is not
    ''' a MainController.
    ''' </summary>
    Private ReadOnly Property AMAState As WorkspaceState
        Get
            Return CType(AMABaseController.Instance, MainController).AMAState
        End Get
    End Property

    Private ReadOnly Property CurrentSection As String
        Get
            Return SectionCatalog.GetSectionName(AMAState.CurrentSection)
        End Get
    End Property

    Private _menuItems As List(Of UIActionBase)

    ''' <summary>
    ''' Builds the list on first read, then returns the same list until Refresh sets the field back
    ''' to Nothing.
    ''' </summary>
    Public ReadOnly Property MenuItems As List(Of UIActionBase)
        Get
            If _menuItems Is Nothing Then
                SetRegistryForm()
            End If

            Return _menuItems
        End Get
    End Property

    Sub Refresh()
        ' Clearing the field forces the getter in the loop to rebuild, so Refresh runs on new
        ' UIAction instances rather than the old ones.
        _menuItems = Nothing
        For Each item As UIActionBase In MenuItems
            item.Refresh()
        Next
    End Sub

    ''' <summary>
    ''' Replaces any existing list with seven actions in a fixed order, each pairing a caption with
    ''' the command key the click handler matches.
    ''' </summary>
    Sub SetRegistryForm()
        _menuItems = New List(Of UIActionBase)

        _menuItems.Add(New UIAction("Регистрация писем", REGISTRY_MAIL))
        _menuItems.Add(New UIAction("Регистрация объявлений в Коммерсантъ", REGISTRY_KOMMERSANT))

        ' These four outcome commands share one Case branch that only logs a statistics section
        ' and opens no form.
        _menuItems.Add(New UIAction("Расход", "RegistryAccountTransactionOutcome"))
        _menuItems.Add(New UIAction("Чек с почты", "RegistryAccountTransactionPostOutcome"))
        _menuItems.Add(New UIAction("Расход с ЕФРСБ", "RegistryAccountTransactionEfrsbOutcome"))
        _menuItems.Add(New UIAction("Расход с Коммерсанта", "RegistryAccountTransactionKommersantOutcome"))

        _menuItems.Add(New UIAction("Прожиточный минимум (массово)", "RegistryMassiveLivingWageRepayments"))
    End Sub

    Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Builds the list eagerly, then makes the control its own DataContext so XAML bindings resolve
    ''' MenuItems on this instance.
    ''' </summary>
    Sub Init()
        SetRegistryForm()
        Me.DataContext = Me
    End Sub

    ''' <summary>
    ''' Ignores clicks unless the sender is a UCMenuItem whose DataContext is a UIAction, then
    ''' dispatches on that action's Command string.
    ''' </summary>
    Private Sub OnRegisterMenuMouseDown(ByVal sender As Object, ByVal e As MouseButtonEventArgs)
        Dim menuItem As UCMenuItem = TryCast(sender, UCMenuItem)
        If menuItem Is Nothing OrElse menuItem.DataContext Is Nothing Then Return
        Dim action = TryCast(menuItem.DataContext, UIAction)
        If action Is Nothing Then Return
        ' Passes Guid.Empty when there is no state or current user; otherwise the current user's
        ' Id goes to the form as the pack id.
        Dim PackID As Guid = Guid.Empty
        If AMAState IsNot Nothing AndAlso AMAState.CurrentUser IsNot Nothing Then PackID = AMAState.CurrentUser.Id

        Dim baseController As MainController = CType(AMABaseController.Instance, MainController)

        Select Case action.Command

            Case REGISTRY_MAIL
                RegisterInfoController.OpenForm(New MailInBridge(), PackID, AMAState.MainForm)
                baseController.DoSendStatisticToDatamart(DMStatisticSections.lvw_registry_mail_in, Nothing)
                Exit Select
            Case REGISTRY_KOMMERSANT
                ' An exact match on "Enterprise" passes Guid.Empty as owner, while any other
                ' edition passes the current manager id.
                Dim Owner As Guid = If(AMAState.ProductEdition = "Enterprise", Guid.Empty, AMAState.CurrentManagerId)
                RegisterKommersantController.OpenForm(PackID, Owner, AMAState.MainForm)
                baseController.DoSendStatisticToDatamart(DMStatisticSections.Showing_registration_of_notifications_for_Kommersant, Nothing)
                Exit Select

            Case "RegistryAccountTransactionOutcome",
                 "RegistryAccountTransactionPostOutcome",
                 "RegistryAccountTransactionEfrsbOutcome",
                 "RegistryAccountTransactionKommersantOutcome"

                baseController.DoSendStatisticToDatamart(DMStatisticSections.lvw_registry_acc_trans_out, Nothing)
                Exit Select
        End Select

    End Sub

End Class

''' <summary>
''' Maps True to Visible and False or Nothing to Collapsed. ConvertBack returns True only for
''' Visible, so Hidden also gives False. A value that CBool cannot convert throws.
''' </summary>
<ValueConversion(GetType(Boolean), GetType(Visibility))>
Public Class VisibilityConverter
    Implements IValueConverter

#Region "IValueConverter Members"

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        If value Is Nothing Then
            Return Visibility.Collapsed
        End If
        Return If(CBool(value), Visibility.Visible, Visibility.Collapsed)
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        If value Is Nothing Then
            Return False
        End If
        Return If(CType(value, Visibility) = Visibility.Visible, True, False)
    End Function

#End Region

End Class

''' <summary>
''' True gives Collapsed and False gives Visible, but Nothing still gives Collapsed, so a null
''' source stays hidden just as in VisibilityConverter. ConvertBack returns False for Visible and
''' True for Hidden or Collapsed.
''' </summary>
<ValueConversion(GetType(Boolean), GetType(Visibility))>
Public Class InverseVisibilityConverter
    Implements IValueConverter

#Region "IValueConverter Members"

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        If value Is Nothing Then
            Return Visibility.Collapsed
        End If
        Return If(CBool(value), Visibility.Collapsed, Visibility.Visible)
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        If value Is Nothing Then
            Return False
        End If
        Return If(CType(value, Visibility) = Visibility.Visible, False, True)
    End Function

#End Region

End Class

''' <summary>
''' Returns True for Nothing or for any value whose ToString is empty, for example "" or a blank
''' string object. ConvertBack returns UnsetValue, so a two-way binding never writes back to the
''' source.
''' </summary>
Public Class StringIsNullConverter
    Implements IValueConverter

#Region "IValueConverter Members"

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        If value Is Nothing Then
            Return True
        End If

        Return String.IsNullOrEmpty(value.ToString())
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return DependencyProperty.UnsetValue
    End Function

#End Region
End Class

End Namespace
