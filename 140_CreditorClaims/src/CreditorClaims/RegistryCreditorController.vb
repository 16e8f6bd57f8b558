' Decides which creditor registry commands are enabled and runs them against the state's current
' row. A command passes EnabledCommand, then DoCommand sets a wait cursor and dispatches to
' opening the registry form, deleting the creditor record or editing the contact, showing any
' exception in an error box. Each of these paths runs Refresh only after a confirmed dialog or a
' successful delete. Every constructed controller is stored in a shared field, which
' RegistryCreditorContentView reads back through RegistryCreditorControllerInstance.
Imports OBVEVO.Data.CreditorRegistryDS
Imports OBVEVO.Domain
Imports OBVEVO.UIBase
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Common
Namespace CreditorClaims
''' <summary>
''' RegistryCreditorController
''' </summary>
''' <remarks></remarks>
Public Class RegistryCreditorController
    Inherits ManagerProcedureForms.RegistryController

    ''' <summary>
    ''' Used only to record failures of the permission checks.
    ''' </summary>
    Private ReadOnly logger As log4net.ILog = log4net.LogManager.GetLogger(GetType(RegistryCreditorController))

    ' singleton
    Private Shared controllerInstance As RegistryCreditorController = Nothing

    ''' <summary>
    ''' Create new instance 
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New(ByVal view As IView)
        MyBase.New(view)
        ' Each construction overwrites the shared instance, so the last controller created is the
        ' one views receive.
        controllerInstance = Me
    End Sub

    Private ReadOnly Property CreditorRow() As CreditorRegistryDS.CreditorRegistryRow
        Get
            ' Casts on every access, so the current row must be a CreditorRegistryRow whenever a
            ' command uses it.
            Return CType(AMAState.CurrentRow, CreditorRegistryDS.CreditorRegistryRow)
        End Get
    End Property

    ''' <summary>
    ''' Returns RegistryCreditorControllerInstance
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Property RegistryCreditorControllerInstance() As RegistryCreditorController
        Get
            Return controllerInstance
        End Get
        Set(ByVal Value As RegistryCreditorController)
            controllerInstance = Value
        End Set
    End Property

    ''' <summary>
    ''' InitController
    ''' </summary>
    ''' <param name="view"></param>
    ''' <remarks></remarks>
    Public Shared Sub Initialize(ByVal view As IView)
        ' The constructor already stores the new instance, so this assignment stores the same
        ' object again.
        controllerInstance = New RegistryCreditorController(view)
    End Sub

    ''' <summary>
    ''' EnabledCommand
    ''' </summary>
    ''' <param name="commandId"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function EnabledCommand(ByVal commandId As String) As Boolean
        ' Starts from whether a procedure is selected. The four creditor commands also need
        ' AMAState.IsSingle. Every other id, including DClick and BInsert, is decided by the base
        ' controller alone.
        Dim ret As Boolean = AMAState.IsProcedureSelected
        Select Case commandId
            Case "CreditorProps", "CreditorCard", "BEnter"
                ret = ret AndAlso AMAState.IsSingle
            Case "DelCreditor", "BDelete"
                ret = ret AndAlso AMAState.IsSingle
            Case Else
                Return MyBase.EnabledCommand(commandId)
        End Select
        Return ret
    End Function

    Public Overrides Sub DoCommand(ByVal commandId As String)
        ' Disabled commands are ignored without a message. The cursor is reset in Finally, so it
        ' is restored after failures too. Handler exceptions are shown, not rethrown.
        If Me.EnabledCommand(commandId) Then
            GAppContext.Instance.MainForm.Cursor = Cursors.WaitCursor
            Try
                Select Case commandId
                    Case "CreditorProps", "DClick", "BEnter"
                        OpenCreditorRegistryForm()
                    Case "DelCreditor", "BDelete"
                        DeleteRegistryCreditor()
                    Case "BInsert"
                        ' Вставка отключена
                    Case "CreditorCard"
                        EditContactData()
                    Case Else
                        MyBase.DoCommand(commandId)
                End Select
            Catch e As Exception
                Alert.ShowErrorBox(e)
            Finally
                GAppContext.Instance.MainForm.Cursor = Cursors.Default
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Properties ToolbarActions
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property ToolbarActions() As OBVEVO.UIBase.Action()
        Get
            ' A new array is built on each read. The last item depends on TypeDeptor.
            Return New OBVEVO.UIBase.Action() { _
                    RegistryActions.PrintRegistryAction _
                    , RegistryActions.DeleteCreditorAction _
                    , RegistryActions.GetCreditorOtherMenu(Me.TypeDeptor)
                    }
        End Get
    End Property
    ''' <summary>
    ''' Properties PopupActions
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property PopupActions() As OBVEVO.UIBase.Action()
        Get
            Return New OBVEVO.UIBase.Action() { _
                    RegistryActions.CreditorPropsAction _
                    , RegistryActions.DeleteCreditorAction _
                    , RegistryActions.GetCreditorOtherMenu(Me.TypeDeptor)
                    }
        End Get
    End Property

    ''' <summary>
    ''' number_line is passed as text and is empty when null. The part argument is 3 for percent
    ''' rows and the row's own part otherwise. Using disposes the form whatever the result, and the
    ''' grid refreshes only on OK.
    ''' </summary>
    Private Sub OpenCreditorRegistryForm()
        Dim number_line As String = String.Empty
        If Not CreditorRow.Isnumber_lineNull Then
            number_line = CreditorRow.number_line.ToString
        End If
        Using frm As New CreditorRegistryForm(CreditorRow.registry_id, _
                           CreditorRow.queue, _
                           CType(IIf(CreditorRow._isPercent = True, 3, CreditorRow.part), Byte), _
                           CreditorRow.manproc_id, _
                           number_line)
        If frm.ShowDialog() = DialogResult.OK Then
            Me.DoCommand("Refresh")
        End If
        End Using
    End Sub

    ''' <summary>
    ''' In enterprise mode the user must hold the employer delete permission for the project group.
    ''' A denied check, or one that throws, ends the method before any prompt. When the row is its
    ''' creditor's root (root_id equals registry_id), the prompt adds that all claims and archive
    ''' records go too.
    ''' </summary>
    Private Sub DeleteRegistryCreditor()
        Dim message As String
        Try

            Dim _hasRightsToDeleteEmp As Boolean
            If Common.g_IsEnterprise Then
                _hasRightsToDeleteEmp = GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, AMAState.ProjectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Delete)
                If Not _hasRightsToDeleteEmp Then
                    Alert.Warning(Nothing, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel())
                    Return
                End If
            End If

        Catch e As Exception
            logger.ErrorFormat("Ошибка при проверке уровня доступа: {0}", e)
            Alert.ShowErrorBox(e)
            Return
        End Try

        message = "Вы действительно хотите удалить выделенную запись о кредиторе из реестра?"
        If CreditorRow.root_id = CreditorRow.registry_id Then
            message = message & ControlChars.CrLf _
                    & "Внимание! Будут удалены все требования этого кредитора." _
                    & ControlChars.CrLf & "Также будут удалены связанные архивные записи о кредиторе."
        End If
        ' After a Yes, every selected item that is a CreditorRegistryRow goes to
        ' CreditorRegistryBO.Delete, and the grid refreshes only when that returns True.
        If AMAState.IsSingle Then
            If Alert.YesNo(AMAState.MainForm, message) Then
                Dim rows As List(Of CreditorRegistryRow) = New List(Of CreditorRegistryRow)
                For Each curRow In AMAState.SelectedRows
                    Dim registryRow As CreditorRegistryRow = Nothing
                    registryRow = TryCast(curRow, CreditorRegistryRow)
                    If registryRow IsNot Nothing Then
                        rows.Add(registryRow)
                    End If
                Next
                If CreditorRegistryBO.Delete(rows, _
                                             CreditorRow._isPercent, _
                                             Nothing, _
                                             CreditorRow._isPercent, _
                                             0D, _
                                             0D) Then
                    Me.DoCommand("Refresh")
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Изменяет данные контакта, отображаемые в Реестре
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub EditContactData()
        ' Uses the same permission gate as deletion but checks the update operation. The contact
        ' form receives the row's contact_id and manproc_id with two False flags.
        Try

            Dim _hasRightsToUpdateEmp As Boolean
            If Common.g_IsEnterprise Then
                _hasRightsToUpdateEmp = GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, AMAState.ProjectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Update)
                If Not _hasRightsToUpdateEmp Then
                    Alert.Warning(Nothing, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel())
                    Return
                End If
            End If

        Catch e As Exception
            logger.ErrorFormat("Ошибка при проверке уровня доступа: {0}", e)
            Alert.ShowErrorBox(e)
            Return
        End Try

        Using frm As New ContactEditForm(CreditorRow.contact_id, CreditorRow.manproc_id, False, False)
        ' Refreshes only on OK, so a cancelled edit leaves the grid as it was.
        If frm.ShowDialog() = DialogResult.OK Then
            Me.DoCommand("Refresh")
        End If
        End Using
    End Sub

End Class
End Namespace
