' Handles the commands of the current-creditors registry grid. EnabledCommand gates each command
' on the selected procedure and the grid selection. DoCommand sends enabled commands to opening
' the registry item, opening the counterparty card, or deleting the selected creditors, and passes
' anything else to RegistryController. The controller stores itself in a shared field when
' constructed, and the view reads that field back as its controller. Each action that changes data
' ends by issuing the Refresh command through DoCommand.
Imports GARTARO.CurrentClaims.Core.CreditorsSection.Controllers

Imports OBVEVO.Common
Imports OBVEVO.UIBase
Imports OBVEVO.Common.CS.UI.Menu
Imports OBVEVO.Data
Imports OBVEVO.Data.BO

Imports EN = GARTARO.Common.CS.AppCommands
Imports GARTARO.UserPermission

Imports log4net

Namespace CreditorClaims

Public Class RegistryCreditorCurController
    Inherits RegistryController
    Private ReadOnly _log As ILog = log4net.LogManager.GetLogger(GetType(RegistryCreditorCurController))
    ''' <summary>
    ''' Holds the most recently constructed controller. The constructor and CreateInstance both
    ''' overwrite it, and RegistryCreditorCurView returns it from its Controller property, so the
    ''' view has no controller until one has been built.
    ''' </summary>
    Private Shared _instance As RegistryCreditorCurController = Nothing

    ''' <summary>
    ''' Возвращает или устанавливает экземпляр активного контроллера
    ''' </summary>
    Public Shared Property RegistryCreditorCurControllerInstance() As RegistryCreditorCurController
        Get
            Return _instance
        End Get
        Set(ByVal Value As RegistryCreditorCurController)
            _instance = Value
        End Set
    End Property


    ''' <summary>
    ''' Создание нового экземпляра контроллера
    ''' </summary>
    Public Shared Sub CreateInstance(ByVal view As IView)
        ' The constructor already assigns _instance, so this line stores the same object a second
        ' time.
        _instance = New RegistryCreditorCurController(view)
    End Sub


    Public Sub New(ByVal view As IView)
        MyBase.New(view)
        'Устанавливаем текущий объект, как активный
        _instance = Me
    End Sub

    ''' <summary>
    ''' CType fails with an InvalidCastException if AMAState.CurrentRow holds another row type; when
    ''' this happens inside a command, DoCommand reports it in its error box.
    ''' </summary>
    Private ReadOnly Property CreditorRow() As CreditorSectionDataSet.CurCreditorSectionRow
        Get
            Return CType(AMAState.CurrentRow, CreditorSectionDataSet.CurCreditorSectionRow)
        End Get
    End Property

    ''' <summary>
    ''' Проверяет доступность заданной команды
    ''' </summary>
    ''' <param name="command">Команда</param>
    ''' <returns>Признак доступности команды</returns>
    Public Overrides Function EnabledCommand(ByVal command As String) As Boolean
        ' Every command handled in this Select first requires a selected procedure; the cases
        ' below narrow that further.
        Dim enabled As Boolean = AMAState.IsProcedureSelected

        Select Case command
            ' Commands that act on a single row also require AMAState.IsSingle.
            Case "CreditorProps", "CreditorCard", "BEnter"
                enabled = enabled AndAlso AMAState.IsSingle
            Case "DelCreditor", "BDelete"
                enabled = enabled AndAlso AMAState.IsHasSelection
            Case Else
                ' Every other command gets its enablement from the base class, including DClick
                ' and BInsert, even though DoCommand handles those two itself.
                Return MyBase.EnabledCommand(command)
        End Select

        Return enabled
    End Function

    ''' <summary>
    ''' Выполняет действие по заданной команде
    ''' </summary>
    ''' <param name="command">Команда</param>
    Public Overrides Sub DoCommand(ByVal command As String)
        ' Disabled commands are ignored without any message. The Refresh issued after edits also
        ' passes through this check.
        If Me.EnabledCommand(command) Then
            ' Finally restores the wait cursor even when a handler throws. Exceptions from any
            ' branch, including the base command, go to an error box instead of propagating.
            GAppContext.Instance.MainForm.Cursor = Cursors.WaitCursor
            Try
                Select Case command
                    Case "CreditorProps", "DClick", "BEnter"
                        ShowCreditorRegistryItem()
                    Case "DelCreditor", "BDelete"
                        DeleteCreditors()
                    Case "BInsert"
                    Case "CreditorCard"
                        CreditorCard()
                    Case Else
                        MyBase.DoCommand(command)
                End Select

            Catch ex As Exception
                Alert.ShowErrorBox(ex)
            Finally
                GAppContext.Instance.MainForm.Cursor = Cursors.Default
            End Try

        End If
    End Sub

    Private Sub ShowCreditorRegistryItem()
        Dim numberLine As String = String.Empty
        ' A null line number reaches the form as an empty string.
        If Not Me.CreditorRow.IsNumberLineNull() Then
            numberLine = Me.CreditorRow.number_line.ToString()
        End If

        ' CByte narrows the queue, so a value outside 0–255 raises an overflow, which DoCommand
        ' catches. The third argument is always zero.
        Dim form = New CreditorRegistryForm2(Me.CreditorRow.registry_id, CByte(Me.CreditorRow.queue), CByte(0), numberLine)
        ' The grid reloads only when the form closes with OK.
        If form.ShowDialog() = DialogResult.OK Then
            Me.DoCommand("Refresh")
        End If
    End Sub

    ''' <summary>
    ''' Показ карточки контрагента
    ''' </summary>
    Private Sub CreditorCard()
        ' In enterprise mode the user needs the CommonEmployer.Update right for the project group.
        ' If the check itself throws, the error is only logged and the card still opens.
        Try

            If OBVEVO.Common.Common.g_IsEnterprise Then
                If Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, AMAState.ProjectGroup, EN.CommonEmployer.Update) Then
                    Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel())
                    Return
                End If
            End If

        Catch ex As Exception
            _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
        End Try

        'Показываем карточку контрагента
        Dim registryData = New CreditorRegistryDS()
        ' Loads the registry record by id to get its contact and procedure ids. If nothing is
        ' found, no form is shown.
        CreditorRegistryBO.GetById(Me.CreditorRow.registry_id, registryData, Nothing)

        If registryData.CreditorRegistry.Any() Then
            Dim registryRow As CreditorRegistryDS.CreditorRegistryRow = registryData.CreditorRegistry(0)
            ' Using disposes the form whether or not it returns OK.
            Using form = New ContactEditForm(registryRow.contact_id, registryRow.manproc_id, False, False)
            If form.ShowDialog() = DialogResult.OK Then
                Me.DoCommand("Refresh")
            End If
            End Using
        End If
    End Sub

    Private Sub DeleteCreditors()
        ' Unlike CreditorCard, this permission check has no local Catch, so a failure here reaches
        ' DoCommand's error box.
        If OBVEVO.Common.Common.g_IsEnterprise Then
            If Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, AMAState.ProjectGroup, EN.CommonEmployer.Delete) Then
                Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel())
                Return
            End If
        End If

        Dim msg As String = "Вы действительно хотите удалить выделенные записи о кредиторах из реестра?"
        msg &= vbCrLf & "Внимание! Будут удалены все требования этих кредиторов."

        ' Deletion happens only after a Yes answer. The message warns that all claims of these
        ' creditors are removed as well.
        If Alert.YesNo(AMAState.MainForm, msg) Then
            Dim registryIds As IList(Of Guid) = Me.GetSelectedRegistriesId()
            Dim sectionController As New CurCreditorSectionController(DB.g_Connection)
            ' DeleteCreditors returns a count, and the grid is refreshed only when at least one
            ' record was removed.
            If sectionController.DeleteCreditors(registryIds) > 0 Then Me.DoCommand("Refresh")
        End If
    End Sub

    ''' <summary>
    ''' Collects registry_id, in selection order, from every selected item that is a DataRow. Other
    ''' items are skipped, so the list may be empty.
    ''' </summary>
    Private Function GetSelectedRegistriesId() As IList(Of Guid)
        Dim ret As New List(Of Guid)

        For Each item As Object In AMAState.SelectedRows
            Dim row As DataRow = TryCast(item, DataRow)
            If row Is Nothing Then
                Continue For
            End If
            Dim idObject As Object = row("registry_id")
            If idObject IsNot Nothing Then
                Dim value As Object = idObject
                Dim id As Guid = If((idObject Is Nothing), CType(Nothing, Guid), CType(value, Guid))
                ret.Add(id)
            End If
        Next

        Return ret
    End Function


    ''' <summary>
    ''' Current controller toolbar actions list
    ''' </summary>
    Public Overrides ReadOnly Property ToolbarActions() As OBVEVO.UIBase.Action()
        Get
            ' Each read builds a new array. The toolbar offers print, delete and the creditor
            ' menu; the popup below swaps print for creditor properties.
            Return New OBVEVO.UIBase.Action() {RegistryController.Actions2.PrintRegistry, RegistryController.Actions2.DeleteCreditor, RegistryController.Actions2.CreditorMenu}
        End Get
    End Property


    ''' <summary>
    ''' Actions list for context popup menus
    ''' </summary>
    Public Overrides ReadOnly Property PopupActions() As OBVEVO.UIBase.Action()
        Get
            Return New OBVEVO.UIBase.Action() {RegistryController.Actions2.CreditorProperties, RegistryController.Actions2.DeleteCreditor, RegistryController.Actions2.CreditorMenu}
        End Get
    End Property


End Class

End Namespace
