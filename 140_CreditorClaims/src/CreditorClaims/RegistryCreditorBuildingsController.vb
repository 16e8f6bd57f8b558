' Specializes the registry controller for the list grouped by creditor. Commands from the toolbar,
' the popup menu and grid keys (BEnter, BDelete, DClick, BImport) are checked against the builder
' flag and AMAState.IsSingle. They are then routed to private handlers that read the current
' CreditorRegistryRow or the selected rows. Commands not listed fall back to
' RegistryBuildingsController and from there to GridViewBase. Handlers that change data open a
' modal form or call a business object and then issue Refresh, and deleting creditors also
' subtracts the removed amounts from the building's totals.
Imports OBVEVO.Common
Imports OBVEVO.UIBase
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports GARTARO.UserPermission
Imports GARTARO.Common.CS
Imports Creditor = OBVEVO.Data.CreditorRegistryDS.CreditorRegistryRow

Namespace CreditorClaims
    Public Class RegistryCreditorBuildingsController
        Inherits RegistryBuildingsController

        Private ReadOnly _log As log4net.ILog = log4net.LogManager.GetLogger(GetType(RegistryCreditorBuildingsController))

#Region "Constructor"
        ''' <summary>
        ''' This is separate from the base class's shared field of the same name. Constructing this
        ''' class sets both, because the base constructor stores the instance first.
        ''' </summary>
        Private Shared _controller As RegistryCreditorBuildingsController = Nothing
        Public Sub New(ByVal view As IView)
            MyBase.New(view)
            _controller = Me
        End Sub
#End Region

#Region "Base class override"
        Public Overrides Function EnabledCommand(ByVal command As String) As Boolean
            Dim enabled As Boolean = AMAState.IsBuilderDeptor

            Select Case command
                Case "CreditorProps", "CreditorCard", "BEnter"
                    ' Both the builder flag and AMAState.IsSingle must be true; the handlers then
                    ' act on the current row through CreditorRow.
                    enabled = enabled AndAlso AMAState.IsSingle
                Case "DelCreditor", "BDelete"
                    enabled = enabled AndAlso AMAState.IsSingle
                ' The archive pair is repeated here because this override does not fall through to
                ' the base for the cases it lists.
                Case "ShowArch"
                    enabled = enabled AndAlso Not Settings.Instance.ARegistryBShowArch
                Case "HideArch"
                    enabled = enabled AndAlso Settings.Instance.ARegistryBShowArch
                Case "NewClaim", "BInsert"
                Case Else
                    ' DClick, BImport and the print and import commands are judged by the base
                    ' override.
                    Return MyBase.EnabledCommand(command)
            End Select
            Return enabled
        End Function

        Public Overrides Sub DoCommand(ByVal command As String)
            If EnabledCommand(command) Then
                GAppContext.Instance.MainForm.Cursor = Cursors.WaitCursor

                Try
                    Select Case command
                        Case "ShowArch"
                            MyBase.ShowArchive()
                        Case "HideArch"
                            MyBase.HideArchive()

                        ' A double-click and the Enter key open the same properties dialog as the
                        ' menu item.
                        Case "CreditorProps", "DClick", "BEnter"
                            ShowCreditorProperties()
                        Case "DelCreditor", "BDelete"
                            DeleteCreditor()
                        Case "CreditorCard"
                            ShowCreditorCard()
                        Case "BImport", "ImportFromClipboard"
                            ImportFromClipboard()
                        Case "OpenImportTemplate"
                            OpenImportTemplate()
                        ' BInsert is consumed without action, so it never reaches the base
                        ' handler.
                        Case "BInsert"
                        Case Else
                            ' The base DoCommand calls EnabledCommand again, which resolves to
                            ' this override. Its own Finally resets the cursor before this one
                            ' does.
                            MyBase.DoCommand(command)
                    End Select
                Catch ex As Exception
                    Alert.ShowErrorBox(ex)
                Finally
                    GAppContext.Instance.MainForm.Cursor = Cursors.Default
                End Try
            End If
        End Sub

        Public Overrides ReadOnly Property ToolbarActions() As Action()
            Get
                Return New Action() {RegistryActions.PrintBuildings, RegistryActions.DeleteCreditor, RegistryActions.CreditorsOtherMenu}
            End Get
        End Property

        Public Overrides ReadOnly Property PopupActions() As Action()
            Get
                Return New Action() {RegistryActions.CreditorProps, RegistryActions.DeleteCreditor, RegistryActions.CreditorsOtherMenu}
            End Get
        End Property

#End Region

        Private Sub ShowCreditorProperties()
            Dim numberLine As String = String.Empty
            ' number_line may be null in the typed row, and reading it unchecked would throw, so a
            ' null becomes an empty string.
            If Not CreditorRow.Isnumber_lineNull Then
                numberLine = CreditorRow.number_line.ToString()
            End If

            ' Using disposes the modal form, and the grid reloads only when the dialog closes with
            ' OK.
            Using form As CreditorRecordForm = New CreditorRecordForm(CreditorRow.registry_id, CreditorRow.queue, CreditorRow.part, numberLine)
                Dim result As DialogResult = form.ShowDialog()
                If result = DialogResult.OK Then
                    DoCommand("Refresh")
                End If
            End Using
        End Sub

        Private Sub DeleteCreditor()
            Try
                ' Enterprise mode requires the Delete right. If the check throws, the error is
                ' logged and deletion continues to the confirmation.
                If Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, AMAState.ProjectGroup, AppCommands.CommonEmployer.Delete) Then
                    Alert.Warning(AMAState.MainForm, PermissionChecker.NotEnoughEmplAccessLevel())
                    Return
                End If
            Catch ex As Exception
                _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
            End Try

            '/// <summary>
            'модальное окно;
            'текст сообщения: "Вы действительно хотите удалить выделенную запись о кредиторе из реестра?" + (в случае удаления главного  элемента: "#crlf Внимание! Будут удалены все требования этого кредитора. Также будут удалены связанные архивные записи о кредиторе.");
            'кнопки: Да (TAlertYes) и Нет (TAlertNo);
            '</summary>
            '<remarks>
            'Для реализации Задачи: 7597
            '</remarks>

            Dim message As String = "Вы действительно хотите удалить выделенную запись о кредиторе из реестра?"

            ' A row whose root_id equals its own registry_id gets the extra warning that its
            ' claims and related archive records will be removed too.
            If CreditorRow.root_id = CreditorRow.registry_id Then
                message &= vbCrLf & "Внимание! Будут удалены все требования этого кредитора. Также будут удалены связанные архивные записи о кредиторе."
            End If

            ' The building id is read from the current row before deletion, and all removed totals
            ' are applied to that one building.
            Dim buildingId As Guid = CreditorRow.building_id
            Dim deletedSum As Decimal = 0
            Dim deletedRest As Decimal = 0

            If Alert.YesNo(AMAState.MainForm, message) Then
                Dim rows As List(Of Creditor) = New List(Of Creditor)()
                ' Selected items that are not creditor rows are skipped, so a mixed selection
                ' deletes only the creditor rows.
                For Each item As Object In AMAState.SelectedRows
                    Dim row As Creditor = Nothing
                    row = TryCast(item, Creditor)

                    If row IsNot Nothing Then
                        rows.Add(row)
                    End If
                Next

                ' deletedSum and deletedRest start at zero and are passed to Delete, then to
                ' UpdateBuilding. Building totals and the grid change only when Delete returns
                ' True.
                If CreditorRegistryBO.Delete(rows, False, Nothing, False, deletedSum, deletedRest) Then
                    UpdateBuilding(buildingId, deletedSum, deletedRest)
                    DoCommand("Refresh")
                End If
            End If

        End Sub

        '10369: Обновляем общие суммы по строительному объекту при удалении кредитора
        Private Sub UpdateBuilding(ByVal buildingId As Guid, ByVal sum As Decimal, ByVal rest As Decimal)
            Try
                ' Loads the building and adjusts its first row. For example, building_sum 1000 and
                ' building_rest 400, with sum 250 and rest 100, become 750 and 300 before
                ' BuildingBO.Update saves them.
                Dim oDs As BuildingDS = BuildingBO.GetById(buildingId)
                Dim oRow As BuildingDS.BuildingRow = oDs.Building(0)
                With oRow
                    .building_sum -= sum
                    .building_rest -= rest
                End With

                BuildingBO.Update(oDs)
            Catch ex As Exception
                ' Any failure is rethrown wrapped, with the original as the inner exception.
                ' DeleteCreditor then skips its Refresh, and DoCommand shows the error.
                Throw New Exception("Ошибка при обновлении общих сумм по объекту строительства", ex)
            End Try
        End Sub

        Private Sub ShowCreditorCard()
            Try
                ' Opening the card needs the Update right in enterprise mode, and this warning has
                ' no owner window.
                If Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, AMAState.ProjectGroup, AppCommands.CommonEmployer.Update) Then
                    Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel())
                    Return
                End If
            Catch ex As Exception
                _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
            End Try

            ' Edits the creditor's contact within its procedure; the grid refreshes only on OK.
            Using contactForm As ContactEditForm = New ContactEditForm(CreditorRow.contact_id, CreditorRow.manproc_id, False, True)
                Dim result As DialogResult = contactForm.ShowDialog()
                If result = DialogResult.OK Then

                    DoCommand("Refresh")

                End If
            End Using

        End Sub

        'обработчик кнопки
        '<remarks>
        'Для реализации Задачи: 3143
        '</remarks>
        Private Sub ImportFromClipboard()

            Try

                ' Import requires the Create right. If the check throws, the error is logged and
                ' the import still runs.
                If Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, AMAState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
                    Alert.Warning(AMAState.MainForm, PermissionChecker.NotEnoughEmplAccessLevel)
                    Exit Sub
                End If
            Catch ex As Exception
                _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
            End Try

            Dim importer As BuildingClipboardImporter = New BuildingClipboardImporter()
            ' The importer performs the whole clipboard import, and this controller issues no
            ' Refresh afterwards.
            importer.ImportFromClipboard()
        End Sub

        '<remarks>
        'Для реализации Задачи: 9184
        '</remarks>
        Private Sub OpenImportTemplate()
            ' There is no permission check here, so the sample file opens whenever the command is
            ' enabled.
            Dim importer As BuildingClipboardImporter = New BuildingClipboardImporter()
            importer.OpenSampleFile()
        End Sub

#Region "Properties"

        '<remarks>
        'Для реализации Задачи: 9234
        '</remarks>
        Private ReadOnly Property CreditorRow() As Creditor
            Get
                Dim row As CreditorRegistryDS.CreditorRegistryRow
                ' Returns Nothing when there is no current row or it is of another type.
                If TypeOf AMAState.CurrentRow Is CreditorRegistryDS.CreditorRegistryRow Then
                    row = CType(AMAState.CurrentRow, CreditorRegistryDS.CreditorRegistryRow)
                Else
                    row = Nothing
                End If

                Return row
            End Get
        End Property
#End Region

#Region "Реализация слоя управления"

        '<remarks>
        'Для реализации Задачи: 9234
        '</remarks>
        Public Shared Property RegistryCreditorBuildingsControllerInstance() As RegistryCreditorBuildingsController
            Get
                Return _controller
            End Get
            Set(ByVal Value As RegistryCreditorBuildingsController)
                _controller = Value
            End Set
        End Property

        '<remarks>
        'Для реализации Задачи: 9234
        '</remarks>
        Public Shared Sub CreateInstance(ByVal view As IView)
            ' The constructor chain also stores this instance in the base class's shared field.
            _controller = New RegistryCreditorBuildingsController(view)
        End Sub

#End Region

    End Class
End Namespace
