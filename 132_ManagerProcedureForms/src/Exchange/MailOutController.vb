' Drives the outgoing-mail list page: it decides which commands are available for the current
' selection, runs them, and rebuilds the toolbar and context menu. DoCommand first asks
' EnabledCommand, then sends the command to a private handler or to the base page. Most handlers
' run the same permission check, act on AMAState.SelectedRows or AMAState.CurrentRow, save through
' the BO classes, and finish with DoCommand("Refresh") so the grid shows the new data. The shared
' AddMailOutComment and GenerateInventoryDocument take a WorkspaceState and read nothing from the
' instance. The static MailOutControllerInstance holds the most recently built controller.
Imports MailOutRow = OBVEVO.Data.MailOutDS.MailOutRow
Imports Action = OBVEVO.UIBase.Action
Imports System.Text
Imports GARTARO.Data.CS.AttachedFile
Imports GARTARO.Data.CS.Mail
Imports ManagerProcedureForms
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Data.BO.Mail
Imports OBVEVO.Domain.Mail
Imports OBVEVO.UIBase

Namespace Exchange
''' <summary>
''' Overrides the MailCommandPage hooks for outgoing mail: the command switch, the action lists, and
''' the property, copy, delete, print, envelope, inventory and comment handlers.
''' </summary>
Public Class MailOutController
    Inherits MailCommandPage

    ''' <summary>
    ''' One shared logger for the whole class; the static helpers use it too, so it cannot be an
    ''' instance field.
    ''' </summary>
    Private Shared log As log4net.ILog = log4net.LogManager.GetLogger(GetType(MailOutController))

#Region " Implementation "

    ''' <summary>
    ''' The "more" drop-down holding return, inventory printing and commenting. It is built once per
    ''' controller, and that same object is placed in both the toolbar and the popup arrays.
    ''' </summary>
    Private otherMenu As Action

    ''' <summary>
    ''' Both the constructor and Create assign this property, so it always refers to the controller
    ''' built last, whichever way it was built.
    ''' </summary>
    Public Shared Property MailOutControllerInstance As MailOutController = Nothing

    ''' <summary>
    ''' Builds the overflow menu and, when a manager is chosen, highlights that manager's default
    ''' envelope address kind.
    ''' </summary>
    Public Sub New(ByVal view As IView)
        MyBase.New(view)

        MailOutControllerInstance = Me

        Me.otherMenu = _
                   New ActionToolbar("OtherMenu", "Ещё", String.Empty, _
                   ActionTypes.Menu, _
                   {MailActions.ReturnAction, _
                    MailActions.PrintInventoryAction, MailActions.AddCommentAction}) With {.IsVisibleText = True}

        ' default_post_address is used directly as an index into PrintEnvelopeAction.SubActions.
        ' For example, 1 makes the second sub-action bold. A null or negative value leaves every
        ' item with its current style.
        If (CreditorClaims.WorkspaceState.CurrentManagerId <> Guid.Empty) Then
            Dim row As ManagerDS.ManagerRow
            row = ManagerBO.GetById(CreditorClaims.WorkspaceState.CurrentManagerId).Manager(0)
            If (Not row.Isdefault_post_addressNull AndAlso row.default_post_address >= 0) Then
                DirectCast(ActionDefinitions.PrintEnvelopeAction.SubActions(row.default_post_address), ActionToolbar).FontStyle = Drawing.FontStyle.Bold
            End If
        End If

    End Sub

    ''' <summary>
    ''' Builds a new action on each read. Its name "NewMail" is the key that EnabledCommand and the
    ''' base DoCommand match on.
    ''' </summary>
    Protected Overrides ReadOnly Property FirstAction() As Action
        Get
            Return New ActionToolbar("NewMail", "Зарегистрировать исходящее", "TAddButton.png") With {.IsAdd = True, .IsVisibleText = True}
        End Get
    End Property

    ''' <summary>
    ''' The export action comes before the plain print action, so that order is what the print menu
    ''' shows.
    ''' </summary>
    Public Overrides ReadOnly Property PrintActions() As Action()
        Get
            Return New Action() {MailActions.ExportExcelAction, ActionDefinitions.PrintAction}
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Assigns the shared instance; the constructor has already done the same.
    ''' </summary>
    Public Shared Sub Create(ByVal view As IView)
        MailOutControllerInstance = New MailOutController(view)
    End Sub

    ''' <summary>
    ''' Returns True as soon as any selected row has a non-null is_reply. EnabledCommand negates
    ''' this for "IsReturn", so one such row disables the toggle for the whole selection. If the
    ''' cast or the column access throws, the catch also returns True, which again disables
    ''' "IsReturn".
    ''' </summary>
    Private Function IsMailSent() As Boolean
        Try
            Return AMAState.SelectedRows.Cast(Of MailOutRow)().Any(Function(row) Not row.Is_replyNull())
        Catch
            Return True
        End Try
    End Function

    ''' <summary>
    ''' Returns True when at least one selected row has a null or empty rpss_id, meaning the
    ''' registry command has something it can use. A failure while reading falls back to True, so
    ''' the command stays enabled and DoCreateMailRegistry does the real filtering.
    ''' </summary>
    Private Function IsMailRepliedExist() As Boolean
        Try
            Return AMAState.SelectedRows.Cast(Of MailOutRow)().Any(Function(row) row.Isrpss_idNull OrElse String.IsNullOrEmpty(row.rpss_id))
        Catch
            Return True
        End Try
    End Function

    ''' <summary>
    ''' Every case here starts from "a procedure is selected". "NewMail" needs nothing more, and the
    ''' other commands also need a selection. Example: a procedure and two rows are selected, and
    ''' one row has is_reply set; then "IsReturn" gives False while "CopyMail" gives True.
    ''' </summary>
    Public Overrides Function EnabledCommand(ByVal command As String) As Boolean
        Dim flt As Boolean = AMAState.IsProcedureSelected

        Select Case command
            ' The empty case is deliberate: flt stays equal to IsProcedureSelected, so a new mail
            ' can be registered with nothing selected.
            Case "NewMail" 'Новое письмо
            Case "ShowMailProps" 'Свойства выбранного письма
                flt = flt AndAlso AMAState.IsHasSelection
            Case "CopyMail" 'Скопировать
                flt = flt AndAlso AMAState.IsHasSelection
            Case "DeleteMail" 'Удалить письмо
                flt = flt AndAlso AMAState.IsHasSelection
            Case "Print" 'Печать выбранного письма
                flt = flt AndAlso AMAState.IsHasSelection
            Case "PrintEnvelope" 'Печать конверта
                flt = flt AndAlso AMAState.IsHasSelection
            Case "AddComment" 'Комментарий
                flt = flt AndAlso AMAState.IsHasSelection
            Case "PrintInventory" 'Опись вложений формы 107
                flt = flt AndAlso AMAState.IsHasSelection
            Case "IsReturn"
                flt = flt AndAlso AMAState.IsHasSelection AndAlso Not IsMailSent()
            Case "CreateMailRegistry"
                flt = flt AndAlso AMAState.IsHasSelection AndAlso IsMailRepliedExist()
            Case "ResponseToMailOut"
                flt = flt AndAlso AMAState.IsHasSelection
            ' Commands not listed, such as "ToPacketRequest", "ToBankOut", "ExportExcel" and
            ' "Refresh", take their availability from the base page.
            Case Else
                Return MyBase.EnabledCommand(command)
        End Select

        Return flt
    End Function

    ''' <summary>
    ''' Because of this guard, a disabled command does nothing even when code calls it directly. The
    ''' nested DoCommand("Refresh") calls in the handlers pass through the same check.
    ''' </summary>
    Public Overrides Sub DoCommand(ByVal command As String)
        If Not EnabledCommand(command) Then Return

        ' The wait cursor wraps every handler. Any exception is shown in an error box rather than
        ' passed to the caller, and the Finally block always puts the default cursor back.
        GAppContext.Instance.MainForm.Cursor = Cursors.WaitCursor
        Try
            Select Case command
                Case "CopyMail" 'Скопировать
                    DoCopyMail()
                Case "IsReturn"
                    DoReturnMail()
                Case "CreateMailRegistry"
                    DoCreateMailRegistry()
                Case "ResponseToMailOut"
                    RegisterResponse()
                Case "ToPacketRequest"
                    ShowPacketRequest()
                Case "ToBankOut"
                    ' Passing True makes ExportModulePackage run its permission check before
                    ' exporting.
                    ExportModulePackage(True)
                Case "ExportExcel"
                    DoExportExcel()
                Case Else
                    MyBase.DoCommand(command)
            End Select
        Catch err As Exception
            Alert.ShowErrorBox(err)
        Finally
            GAppContext.Instance.MainForm.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' When Settings.Instance.EVRONO is on, ToBankOutAction is added right after
    ''' PacketRequestAction. Otherwise the two lists are the same. A new array is returned on every
    ''' read.
    ''' </summary>
    Public Overrides ReadOnly Property ToolbarActions() As Action()
        Get
            If Settings.Instance.EVRONO Then
                Return New Action() {Me.FirstAction, MailActions.ResponseAction, MailActions.PacketRequestAction, MailActions.ToBankOutAction, MailActions.CopyAction, ActionDefinitions.PrintEnvelopeAction, MailActions.DeleteAction, MailActions.MailRegistryAction, Me.otherMenu}
            End If

            Return New Action() {Me.FirstAction, MailActions.ResponseAction, MailActions.PacketRequestAction, MailActions.CopyAction, ActionDefinitions.PrintEnvelopeAction, MailActions.DeleteAction, MailActions.MailRegistryAction, Me.otherMenu}
        End Get
    End Property

    ''' <summary>
    ''' The popup list follows the same EVRONO rule as the toolbar. Here ToBankOutAction goes after
    ''' ResponseAction.
    ''' </summary>
    Public Overrides ReadOnly Property PopupActions() As Action()
        Get
            If Settings.Instance.EVRONO Then
                Return New Action() {MailActions.ShowPropsAction, MailActions.CopyAction, ActionDefinitions.PrintEnvelopeAction, MailActions.ResponseAction, MailActions.ToBankOutAction, MailActions.DeleteAction, Me.otherMenu}
            End If

            Return New Action() {MailActions.ShowPropsAction, MailActions.CopyAction, ActionDefinitions.PrintEnvelopeAction, MailActions.ResponseAction, MailActions.DeleteAction, Me.otherMenu}
        End Get
    End Property

    ''' <summary>
    ''' isNew decides both the permission check and the id. New mail is checked for Create rights
    ''' and uses Guid.Empty as the mail id. An existing mail takes mail_id from the current row,
    ''' which must be a MailOutRow.
    ''' </summary>
    Protected Overrides Sub DoMailProps(ByVal isNew As Boolean)
        Dim id As Guid = Guid.Empty

        If (isNew) Then
            Try
                ' This check runs only in ProPlus mode. If the check itself throws, the error is
                ' logged and the method carries on as though access were granted. The same pattern
                ' repeats in the other handlers.
                If Common.g_IsProPlus AndAlso Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(CreditorClaims.WorkspaceState.CurrentUser, AMAState.ProjectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Create) Then
                    Alert.Warning(AMAState.MainForm, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel)
                    Exit Sub
                End If
            Catch ex As Exception
                log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
            End Try
            id = Guid.Empty
        Else
            id = DirectCast(AMAState.CurrentRow, MailOutRow).mail_id
        End If

        ' Apart from the mail id, this call and the one in DoCopyMail differ only in the fifth
        ' argument: False here, True there.
        Dim form As New MailOutProps.MailOutPropsForm(AMAState.ManProcId, id, CreditorClaims.WorkspaceState.CurrentUser.Id, Nothing, False, False, Nothing, 0)
        form.ShowDialog(AMAState.MainForm)

        ' The grid is refreshed whatever the dialog returns, including Cancel.
        DoCommand("Refresh")
    End Sub

    ''' <summary>
    ''' Opens the property form in copy mode for the current row and then selects the copy the form
    ''' created.
    ''' </summary>
    Private Sub DoCopyMail()
        Try
            If Common.g_IsProPlus AndAlso Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(CreditorClaims.WorkspaceState.CurrentUser, AMAState.ProjectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Create) Then
                Alert.Warning(AMAState.MainForm, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel)
                Exit Sub
            End If
        Catch ex As Exception
            log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
        End Try

        Dim id As Guid = DirectCast(AMAState.CurrentRow, MailOutRow).mail_id

        Dim form As New MailOutProps.MailOutPropsForm(AMAState.ManProcId, id, CreditorClaims.WorkspaceState.CurrentUser.Id, Nothing, True, False, Nothing, 0)
        If (form.ShowDialog(AMAState.MainForm) = DialogResult.OK) Then
            ' The refresh has to come first. Until the grid is rebuilt, the new row is not there
            ' for FindRowById to find by its id in the grid's index column.
            DoCommand("Refresh")

            ' Выделяем новый добавленный документ в списке
            AMAState.GridContentView.ContentViewGrid.Grid.SelectedRows.Clear()
            Dim row As Xceed.Grid.Row = GridRowHelper.FindRowById(AMAState.GridContentView.ContentViewGrid.Grid, form.GetMailOutId(), AMAState.GridContentView.ContentViewState.IndexColumnName)
            ' If the copy is not among the grid rows, for example because a filter hides it, the
            ' selection stays empty.
            If Not row Is Nothing Then
                AMAState.GridContentView.ContentViewGrid.Grid.SelectedRows.Add(row)
                AMAState.GridContentView.ContentViewGrid.Grid.CurrentRow = row
            End If
        End If
    End Sub

    ''' <summary>
    ''' This toggles is_return on each selected row rather than setting it. Two rows with False and
    ''' True become True and False. The whole batch is saved through the DataSet of the first row,
    ''' so all selected rows are expected to belong to that one DataSet.
    ''' </summary>
    Private Sub DoReturnMail()
        Try
            If Common.g_IsProPlus AndAlso Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(CreditorClaims.WorkspaceState.CurrentUser, AMAState.ProjectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Update) Then
                Alert.Warning(AMAState.MainForm, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel)
                Exit Sub
            End If
        Catch ex As Exception
            log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
        End Try

        Dim ds As MailOutDS = Nothing
        For Each row As MailOutDS.MailOutRow In AMAState.SelectedRows
            If ds Is Nothing Then ds = row.Table.DataSet

            row.is_return = Not row.is_return
        Next

        ' With an empty selection ds stays Nothing, so nothing is saved and the grid is not
        ' refreshed.
        If ds IsNot Nothing Then
            MailOutBO.Update(ds)
            DoCommand("Refresh")
        End If

    End Sub

    ''' <summary>
    ''' Registers an incoming reply to exactly one outgoing mail. The reply form gets Guid.Empty as
    ''' its own id and the current row's mail_id as the outgoing mail it answers.
    ''' </summary>
    Protected Sub RegisterResponse()
        Try
            If Common.g_IsProPlus AndAlso Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(CreditorClaims.WorkspaceState.CurrentUser, AMAState.ProjectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Create) Then
                Alert.Warning(AMAState.MainForm, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel)
                Exit Sub
            End If
        Catch ex As Exception
            log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
        End Try

        ' The checks use SelectedRows, but the form reads CurrentRow, so exactly one row must be
        ' selected for the two to agree.
        If AMAState.SelectedRows.Count > 1 Then
            Alert.Warning(AMAState.MainForm, "Выбрано несколько исходящих, для регистрации ответа выберите одно исходящее")
            Exit Sub
        ElseIf AMAState.SelectedRows.Count = 0 Then
            Alert.Warning(AMAState.MainForm, "Выберите исходящее, на которое требуется зарегистрировать ответ")
            Exit Sub
        End If
        Dim form = New MailRegistryForms.MailInPropsForm(AMAState.ManProcId, Guid.Empty, CreditorClaims.WorkspaceState.CurrentUser.Id, DirectCast(AMAState.CurrentRow, MailOutRow).mail_id, False)
        If (form.ShowDialog(AMAState.MainForm) = DialogResult.OK) Then
            ' SendDocumentsArchive runs only after OK and after the refresh, for the whole
            ' procedure.
            DoCommand("Refresh")
            MailInController.SendDocumentsArchive(AMAState.ManProcId)
        End If
    End Sub

    ''' <summary>
    ''' Chooses between two request forms. A procedure for a physical person uses the newer union
    ''' form unless UseOldPacketRequest is set; every other case uses the older PacketRequestForm
    ''' for the debtor.
    ''' </summary>
    Protected Sub ShowPacketRequest()

        If DBCommon.ProcedureForPhysical(AMAState.ProcedureID) AndAlso Not Settings.Instance.UseOldPacketRequest Then
            Dim bridge As New PacketRequestBridge(CreditorClaims.WorkspaceState.CurrentManagerId, AMAState.DebtorID, AMAState.ManProcId, AMAState.ProcedureID, AMAState.MainForm)
            Dim requestForm = CType(GARTARO.PacketRequest.Factory.PacketRequestFactory.ExternalFactory.BuildUnionPacketRequestExternal(DB.g_Connection, bridge, Nothing, False), GARTARO.PacketRequest.Forms.UnionPacketRequestExternal)
            Using packetRequestForm = New GARTARO.PacketRequest.Forms.UnionPacketRequestForm(requestForm, OBVEVO.WebForms.Helpers.PathHelper.FormsPath, OBVEVO.Domain.PacketRequest.PacketRequestKind.Bank)
                ' The owner window is set on the bridge only after the form exists, which is why
                ' the bridge is built first and linked here.
                bridge.SetOwnerWindow(packetRequestForm)

                ' The newer path refreshes after any result except None. The older path refreshes
                ' only after OK.
                If Not packetRequestForm.ShowDialog(AMAState.MainForm) = DialogResult.None Then
                    DoCommand("Refresh")
                End If
            End Using
        Else
            Dim f As New PacketRequestForm(AMAState.ManProcId, PartyKind.Debtor, Nothing)
            If (f.ShowDialog(AMAState.MainForm) = DialogResult.OK) Then
                DoCommand("Refresh")
            End If
        End If

    End Sub

    ''' <summary>
    ''' For each selected row, the cleanup runs in this order: clear references from incoming
    ''' replies, delete the row, remove its attachment folder, lower the registry count, optionally
    ''' remove it from the postal batch, and write the log. The grid is refreshed once at the end.
    ''' </summary>
    Protected Overrides Sub DoDeleteMail()
        Try
            If Common.g_IsProPlus AndAlso Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(CreditorClaims.WorkspaceState.CurrentUser, AMAState.ProjectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Delete) Then
                Alert.Warning(AMAState.MainForm, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel)
                Exit Sub
            End If
        Catch ex As Exception
            log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
        End Try

        ' The plural ending depends on the count. One row gives "запись" and two or more give
        ' "записи".
        If Not Alert.YesNo(AMAState.MainForm, String.Format("Вы уверены, что хотите удалить запис{0} из реестра?", IIf(AMAState.SelectedRows.Count > 1, "и", "ь"))) Then Exit Sub

        For Each row As MailOutRow In AMAState.SelectedRows
            MailInBO.ClearReplyByMailOutId(AMAState.ManProcId, row.mail_id)
            MailOutBO.Delete(row.mail_id)
            Dim currentPath As String = AttachedFileHelper.GetCurrentFilesPath(row.manproc_id, row.mail_id, DBCommon.MailTypeEnum.MailOut)
            AttachedFileHelper.TryDeleteFolder(currentPath, AMAState.MainForm)

            If Not row.Ismail_registry_idNull Then
                ' The count is lowered by one only when it is positive. For example, 5 becomes 4,
                ' while 0 is left as it is, so the stored count never goes below zero.
                Dim count As Integer = MailRegistryBO.GetMailCountByRegistryId(AMAState.ManProcId, row.mail_registry_id)
                If count > 0 Then
                    MailRegistryBO.UpdateMailCountByRegistryId(AMAState.ManProcId, row.mail_registry_id, count - 1)
                End If
            End If

            ' Because this uses And instead of AndAlso, IsServiceAllowed is called even when
            ' russian_post_id is empty. The user is asked separately for each row that has a
            ' postal id.
            If row.russian_post_id <> String.Empty And RussianPostHelper.IsServiceAllowed() Then
                Dim message As String = String.Format("Исходящее №{0} включенно в партию отправления на сайте Почта России. " & vbCrLf & vbCrLf & " Удалить отправление из партии?", row.mail_number)
                If Alert.YesNo(AMAState.MainForm, message) Then
                    RussianPostBatchService.RemoveShipmentsFromBatch(New List(Of String)(New String() {row.russian_post_id}))
                End If
            End If

            ' A log entry is written only when ASaveLog is on and Launcher.Host.MaxDebtors is 0.
            ' The row object still holds its values after MailOutBO.Delete, so DeleteMailLog can
            ' read them.
            If Settings.Instance.ASaveLog AndAlso Launcher.Host.MaxDebtors = 0 Then
                DeleteMailLog(row)
            End If
        Next
        DoCommand("Refresh")
    End Sub

    ''' <summary>
    ''' Checks Create rights and then passes the whole selection to ReportBO.PrintMailOutList.
    ''' </summary>
    Protected Overrides Sub DoPrint()
        Try
            If Common.g_IsProPlus AndAlso Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(CreditorClaims.WorkspaceState.CurrentUser, AMAState.ProjectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Create) Then
                Alert.Warning(AMAState.MainForm, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel)
                Exit Sub
            End If
        Catch ex As Exception
            log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
        End Try

        OBVEVO.Reports.BO.ReportBO.PrintMailOutList(AMAState.SelectedRows)

    End Sub

    ''' <summary>
    ''' Builds one envelope for each selected row, all with the same address kind, and shows them
    ''' together in a single print preview.
    ''' </summary>
    Protected Overrides Sub DoPrintEnvelope(ByVal kind As AddressKind)
        If (CreditorClaims.WorkspaceState.CurrentManagerId = Guid.Empty) Then
            Alert.Warning(AMAState.MainForm, "Нужно выбрать процедуру")
            Exit Sub
        End If

        Try
            If Common.g_IsProPlus AndAlso Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(CreditorClaims.WorkspaceState.CurrentUser, AMAState.ProjectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Create) Then
                Alert.Warning(AMAState.MainForm, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel)
                Exit Sub
            End If
        Catch ex As Exception
            log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
        End Try


        If (AMAState.SelectedRows.Count > 0) Then

            ' In VB the array bound is the upper index, so Count - 1 gives exactly Count slots.
            ' Three rows give indices 0 to 2.
            Dim envelopeInfo(AMAState.SelectedRows.Count - 1) As GALRIRIX.PrintEnvelope.Data
            Dim idx As Integer = 0

            ' The debtor row is loaded once and shared by every envelope, because all selected
            ' rows belong to the same debtor of the current procedure.
            Dim drow As DeptorDS.DeptorRow = DeptorBO.GetById(AMAState.DebtorID).Deptor(0)
            Dim hidePanel As Boolean

            For Each row As MailOutRow In AMAState.SelectedRows
                envelopeInfo(idx) = EnvelopeBuilder.CreateMailOutEnvelope(CreditorClaims.WorkspaceState.CurrentManagerId, AMAState.ProcedureID, drow, row, kind, hidePanel)
                idx = idx + 1
            Next
            ' hidePanel is a local that starts as False. The address warning can appear only if a
            ' CreateMailOutEnvelope call writes back through that argument.
            If (hidePanel) Then
                EnvelopeBuilder.ShowAddressWarning(Nothing)
            End If

            GALRIRIX.PrintEnvelopeAPI.PrintEnvelope.ShowPrintPreview(AMAState.MainForm, envelopeInfo)
        End If
    End Sub

    ''' <summary>
    ''' After the permission check, this builds the inventory document and then records a usage
    ''' statistic through the main controller.
    ''' </summary>
    Protected Overrides Sub DoPrintInventory()
        Try
            If Common.g_IsProPlus AndAlso Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(CreditorClaims.WorkspaceState.CurrentUser, AMAState.ProjectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Create) Then
                Alert.Warning(AMAState.MainForm, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel)
                Exit Sub
            End If
        Catch ex As Exception
            log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
        End Try

        GenerateInventoryDocument(AMAState)

        CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.PrintInventoryAttachmentsDocument, Nothing)
    End Sub

    ''' <summary>
    ''' After the permission check, hands off to the shared AddMailOutComment with this page's
    ''' state.
    ''' </summary>
    Protected Overrides Sub DoAddComment()
        Try
            If Common.g_IsProPlus AndAlso Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(CreditorClaims.WorkspaceState.CurrentUser, AMAState.ProjectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Create) Then
                Alert.Warning(AMAState.MainForm, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel)
                Exit Sub
            End If
        Catch ex As Exception
            log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
        End Try

        AddMailOutComment(AMAState)
    End Sub

    ''' <summary>
    ''' Asks for one comment and writes it to russian_post_comment on every selected outgoing mail.
    ''' Rows are reloaded from the database, so existing comments are read from their saved values,
    ''' not from the grid. If any row already has a comment, the user chooses between replace,
    ''' append and cancel.
    ''' </summary>
    Public Shared Sub AddMailOutComment(ByVal state As CreditorClaims.WorkspaceState)

        If (state.SelectedRows.Count > 0) Then
            Dim comment As String = String.Empty
            Dim commentStatus As MailOutCommentStatus

            ' Cancelling or closing the comment dialog exits before anything is loaded or saved.
            Using form As New FormMailOutComment(state.SelectedRows.Count)
                form.ShowDialog(state.MainForm)
                If (form.DialogResult = DialogResult.OK) Then
                    comment = form.Comment.Trim()
                Else
                    Exit Sub
                End If
            End Using

            ' The emptiness checks use comment, but the value written is currentComment, in which
            ' every LF character has been turned into a space.
            Dim currentComment As String = comment.Replace(vbLf, " ")

            Dim withCommentsOutgoingRows As New List(Of MailOutDS.MailOutRow)()

            Dim hasRussianPostComment As Boolean = False

            For Each correspondent As MailOutRow In state.SelectedRows
                ' A row that the database no longer returns is left out of the update, without any
                ' message.
                Dim outgoingRow As MailOutDS.MailOutRow = MailOutBO.GetByManProcIdAndMailId(correspondent.manproc_id, correspondent.mail_id).MailOut.FirstOrDefault()

                If (outgoingRow IsNot Nothing) Then
                    If (Not String.IsNullOrWhiteSpace(outgoingRow.russian_post_comment)) Then
                        hasRussianPostComment = True
                    End If
                    withCommentsOutgoingRows.Add(outgoingRow)
                End If

            Next

            If hasRussianPostComment Then
                ' The question lists only the mails whose saved comment is not empty, so the user
                ' sees exactly which ones would be affected.
                Dim message = GetMessageGroupRussianPostOutgoingComment(withCommentsOutgoingRows.Where(Function(x) Not String.IsNullOrEmpty(x.russian_post_comment)).ToList())
                Dim maxWidth As Integer = FormCustomDialog.GetMaxWidth(CType(AMABaseController.Instance, MainController).AMAState.MainForm, 150)
                Dim dialog As New FormCustomDialog(Application.ProductName, message, "Да, заменить", "Нет, добавить к существующему", SystemIcons.Question, maxWidth, 0, False, True)
                dialog.ShowDialog(state.MainForm)
                Select Case dialog.CustomDialogResult
                    Case FormCustomDialog.CustomDialogResults.Cancel
                        Exit Sub
                    Case FormCustomDialog.CustomDialogResults.Yes
                        commentStatus = MailOutCommentStatus.Rewrite
                    Case FormCustomDialog.CustomDialogResults.No
                        commentStatus = MailOutCommentStatus.Append
                End Select
            End If


            ' If the comment is blank after trimming, nothing is written, even after the user has
            ' answered the replace-or-append question.
            If (Not String.IsNullOrWhiteSpace(comment)) Then
                For Each row As MailOutDS.MailOutRow In withCommentsOutgoingRows


                    ' When no row had a comment, every row simply gets the new text. Otherwise
                    ' rows without a comment also get the new text, and rows with one follow the
                    ' user's choice. Example with append: saved "A" and new "B" become "A", CRLF,
                    ' "B".
                    If (hasRussianPostComment) Then
                        If (Not String.IsNullOrWhiteSpace(row.russian_post_comment)) Then
                            If (commentStatus = MailOutCommentStatus.Rewrite) Then
                                UpdateMailOutCommentFromRussianPost(row.mail_id, currentComment)
                            ElseIf (commentStatus = MailOutCommentStatus.Append) Then
                                Dim addedComment = row.russian_post_comment & vbCrLf & currentComment
                                UpdateMailOutCommentFromRussianPost(row.mail_id, addedComment)
                            End If
                        Else
                            UpdateMailOutCommentFromRussianPost(row.mail_id, currentComment)
                        End If
                    Else
                        UpdateMailOutCommentFromRussianPost(row.mail_id, currentComment)
                    End If


                Next
            End If
        End If

    End Sub

    ''' <summary>
    ''' Builds the question text. One row gives a single sentence naming its number. For several
    ''' rows, a countdown from rows.Count reaches zero on the last element, so every number except
    ''' the last is followed by ", ". For example, 5, 7 and 9 produce "№5, 7, 9" followed by the
    ''' fixed tail.
    ''' </summary>
    Private Shared Function GetMessageGroupRussianPostOutgoingComment(ByVal rows As List(Of MailOutRow)) As String
        Dim msg = New StringBuilder

        If (rows.Count = 1) Then
            Dim outgoingsRows As MailOutDS.MailOutRow = rows.FirstOrDefault()
            msg.Append(String.Format("В исходящем №{0} уже имеется комментарий.", outgoingsRows.mail_number) & vbLf & "Заменить его новым?")
        Else
            Dim outgoingCount = rows.Count
            msg.Append("В исходящих №")
            For Each row In rows
                outgoingCount -= 1
                If (outgoingCount) <> 0 Then
                    msg.Append(String.Format("{0}, ", row.mail_number))
                Else
                    msg.Append(String.Format("{0} ", row.mail_number))

                End If
            Next
            msg.Append(" уже имеются комментарии." & vbLf & "Заменить их новыми?")
        End If


        Return msg.ToString()


    End Function

    ''' <summary>
    ''' Reloads the single row by id, sets the column through SetDbValue and saves it. An error is
    ''' logged and shown but not thrown again, so the caller's loop moves on to the next mail.
    ''' </summary>
    Private Shared Sub UpdateMailOutCommentFromRussianPost(ByVal mailOutId As Guid, ByVal comment As String)
        Try
            Dim ds As MailOutDS = MailOutBO.GetById(mailOutId)
            Dim row As MailOutDS.MailOutRow = ds.MailOut.FindBymail_id(mailOutId)
            DBCommon.SetDbValue(row, "russian_post_comment", comment, DBCommon.DBTypeEnum.String)
            MailOutBO.Update(ds)
        Catch ex As Exception
            log.ErrorFormat("Ошибка при добавлении комментария для исходящего: {0}", ex)
            Alert.ShowErrorBox(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the attachment inventory pages for each selected mail. The items are the mail's
    ''' document name followed by each .doc attachment without its extension. Each item is wrapped
    ''' into lines and laid out fourteen table rows per page, and every page becomes a Word document
    ''' from one template. All pages for all mails are then opened together as one package.
    ''' </summary>
    Public Shared Sub GenerateInventoryDocument(ByVal state As CreditorClaims.WorkspaceState)
        If (state.SelectedRows.Count > 0) Then

            Dim pageList As New ArrayList()
            Dim templateId As Guid = Util.ConvertLongToGuid(497) ' Опись вложений и ценных предметов формы 107
            Dim parentId As Guid = Guid.Empty
            ' The width-based wrapping below uses this 8-point font, so the line breaks depend on
            ' its measured text widths.
            Dim lineFont As Font = New Font(New FontFamily("Times New Roman"), 8)

            ' Fourteen cells with placeholders {0} to {13} for the track number, one character in
            ' each cell.
            Dim htmlCellPosition As String = "<td>{0}</td>" & vbCrLf & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab &
                                           "                           <td>{1}</td>" & vbCrLf & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab &
                                           "                           <td>{2}</td>" & vbCrLf & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab &
                                           "                           <td>{3}</td>" & vbCrLf & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab &
                                           "                           <td>{4}</td>" & vbCrLf & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab &
                                           "                           <td>{5}</td>" & vbCrLf & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab &
                                           "                           <td>{6}</td>" & vbCrLf & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab &
                                           "                           <td>{7}</td>" & vbCrLf & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab &
                                           "                           <td>{8}</td>" & vbCrLf & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab &
                                           "                           <td>{9}</td>" & vbCrLf & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab &
                                           "                           <td>{10}</td>" & vbCrLf & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab &
                                           "                           <td>{11}</td>" & vbCrLf & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab &
                                           "                           <td>{12}</td>" & vbCrLf & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab &
                                           "                           <td>{13}</td>"


            ' Row templates for the first row of a page (top border), an ordinary row, and the
            ' last row (bottom border). Together they draw the frame around each block of fourteen
            ' rows.
            Dim htmlFirstCellNumRowsPosition As String = "<tr>" & vbCrLf &
                                        "                                                    <td style=""font-size: 8pt; border-left: 1.5pt solid black; border-top: 1.5pt solid black;"" align=""center"">{0}</td>" & vbCrLf &
                                        "                                                    <td style=""font-size: 8pt; border-top: 1.5pt solid black; text-align: justify;"">{1}</td>" & vbCrLf &
                                        "                                                    <td style=""font-size: 8pt; border-top: 1.5pt solid black;"" align=""right"">{2}</td>" & vbCrLf &
                                        "                                                    <td style=""font-size: 8pt; border-right: 1.5pt solid black; border-top: 1.5pt solid black;"" align=""right"">{3}</td>" & vbCrLf &
                                        "                                                </tr>"

            Dim htmlRowPosition As String = "<tr>" & vbCrLf &
                                            "                                                    <td style=""font-size: 8pt; border-left: 1.5pt solid black;"" align=""center"">{0}</td>" & vbCrLf &
                                            "                                                    <td style=""font-size: 8pt; text-align: justify;"">{1}</td>" & vbCrLf &
                                            "                                                    <td style=""font-size: 8pt;"" align=""right"">{2}</td>" & vbCrLf &
                                            "                                                    <td style=""font-size: 8pt; border-right: 1.5pt solid black;"" align=""right"">{3}</td>" & vbCrLf &
                                            "                                                </tr>"

            Dim htmlBorderRowPosition As String = "<tr>" & vbCrLf &
                                                    "                                                   <td style=""font-size: 8pt; border-bottom: 1.5pt solid black; border-left: 1.5pt solid black;"" align=""center"">{0}</td>" & vbCrLf &
                                                    "                                                   <td style=""font-size: 8pt; border-bottom: 1.5pt solid black; text-align: justify;"">{1}</td>" & vbCrLf &
                                                    "                                                   <td style=""font-size: 8pt; border-bottom: 1.5pt solid black;"" align=""right"">{2}</td>" & vbCrLf &
                                                    "                                                   <td style=""font-size: 8pt; border-bottom: 1.5pt solid black; border-right: 1.5pt solid black;"" align=""right"">{3}</td>" & vbCrLf &
                                                    "                                               </tr>"

            ' Two fixed-height rows with an underline, filled with the first two wrapped lines of
            ' the sender text.
            Dim comment As String = "<tr height=""15"">" & vbCrLf &
                                              "                                                          <td style=""font-size: 8pt; border-bottom: 0.5pt solid black;"">{0}</td>" & vbCrLf &
                                              "                                                       </tr>" & vbCrLf &
                                              "                                                       <tr height=""15"">" & vbCrLf &
                                              "                                                          <td style=""font-size: 8pt; border-bottom: 0.5pt solid black;"">{1}</td>" & vbCrLf &
                                              "                                                       </tr>"

            ' Group separator and two decimals. Under a culture that uses a comma and a dot,
            ' 1234.5 formats as "1,234.50"; the real separators come from the current culture.
            Dim declared_value_parameterName As String = "{0:#,0.00}"
            For Each row As MailOutDS.MailOutRow In state.SelectedRows

                Dim currentPath As String = AttachedFileHelper.GetCurrentFilesPath(state.ManProcId, row.mail_id, DBCommon.MailTypeEnum.MailOut)
                ' Creating the folder first means GetFiles cannot fail on a missing directory.
                ' Opening the inventory therefore also leaves an empty attachment folder behind.
                IO.Directory.CreateDirectory(currentPath)

                ' In .NET a search pattern with a three-letter extension also matches longer
                ' extensions that start with it, so "*.doc" picks up .docx files as well.
                Dim filesList As String() = IO.Directory.GetFiles(currentPath, "*.doc")
                Dim filesArray = filesList.Select(Function(item) IO.Path.GetFileName(item)).ToArray()

                Dim filesCount As Integer = filesArray.Length
                Dim filesListByPage As New List(Of String)


                ' The mail's own document is always item 1, even when it has no attachments.
                filesListByPage.Add(row.document_name)

                Dim pageCount As Integer = 1
                Dim lineList As List(Of String)
                If filesCount > 0 Then
                    For Each file In filesArray
                        ' Only the text after the last dot is removed. "act.v2.docx" becomes
                        ' "act.v2".
                        Dim result As Integer = InStrRev(file, ".", -1, CompareMethod.Binary)
                        If result > 0 Then
                            Dim folderfile As String = Left(file, result - 1)
                            filesListByPage.Add(folderfile)
                        End If
                    Next
                End If

                lineList = New List(Of String)
                Dim rastNumCheckCount As Integer

                For Each fileName In filesListByPage
                    ' Each item is wrapped to a width of 312. It is cut to at most fourteen lines,
                    ' so a single item never needs more than one page.
                    Dim currentsFiles As List(Of String) = StringUtils.DivideStringByWidth(fileName, 312, lineFont)

                    If currentsFiles.Count > 14 Then
                        currentsFiles = New List(Of String)(currentsFiles.Take(14))
                    End If

                    ' The current position on the page, from 0 to 13, taken from the number of
                    ' rows generated so far.
                    rastNumCheckCount = (lineList.Count Mod 14)
                    ' An item that does not fit on the rest of the page moves to the next page.
                    ' Example: 10 rows are used and the item needs 6; since 16 is more than 14,
                    ' four blank rows are added (the last with a bottom border) and the item
                    ' starts a new page. An item of exactly 4 lines would still fit.
                    If rastNumCheckCount + currentsFiles.Count > 14 Then

                        Dim blankRows As Integer = 14 - rastNumCheckCount

                        For item As Integer = 1 To blankRows
                            If (item = blankRows) Then
                                lineList.Add(String.Format(htmlBorderRowPosition, "", "", "", ""))
                            Else
                                lineList.Add(String.Format(htmlRowPosition, "", "", "", ""))
                            End If
                        Next

                        rastNumCheckCount = (lineList.Count Mod 14)
                    End If

                    ' Only the first line of each item gets the item number and a quantity of 1.
                    ' Its other wrapped lines leave those columns empty.
                    Dim isNumbered = False

                    For Each line In currentsFiles

                        ' The position is 0 and the counter is 1 only on the very first line of
                        ' the first item, so the declared amount appears once, next to the
                        ' document name.
                        Dim amountColumn As String = If(rastNumCheckCount = 0 AndAlso pageCount = 1, String.Format(declared_value_parameterName, row.declared_amount), String.Empty)
                        Dim numberColumn As String = String.Empty
                        Dim quantyColumn As String = String.Empty
                        '  {0} номер строки
                        '  {1} наименование / материал
                        '  {2} количество
                        '  {3} оценочная стоимость
                        If Not isNumbered Then
                            numberColumn = pageCount.ToString()
                            quantyColumn = "1"
                            isNumbered = True
                        End If

                        ' The row template depends on the position on the page: 0 draws the top
                        ' border, 13 draws the bottom border, and everything in between uses the
                        ' plain row.
                        If rastNumCheckCount = 0 Then
                            lineList.Add(String.Format(htmlFirstCellNumRowsPosition, numberColumn, line, quantyColumn, amountColumn))
                        ElseIf rastNumCheckCount = 13 Then
                            lineList.Add(String.Format(htmlBorderRowPosition, numberColumn, line, quantyColumn, amountColumn))
                        Else
                            lineList.Add(String.Format(htmlRowPosition, numberColumn, line, quantyColumn, amountColumn))
                        End If

                        rastNumCheckCount = (lineList.Count Mod 14)

                    Next
                    ' The counter goes up once per item, so it numbers items, not pages.
                    pageCount += 1

                Next



                ' The last page is padded to a full fourteen rows, so every page chunk has
                ' fourteen rows and ends with a bottom border. Example: 17 rows give position 3,
                ' so 11 blanks are added, making 28 rows and two pages.
                If rastNumCheckCount <> 0 Then
                    Dim blankRows As Integer = 14 - rastNumCheckCount
                    For item As Integer = 1 To blankRows
                        If (item = blankRows) Then
                            lineList.Add(String.Format(htmlBorderRowPosition, "", "", "", ""))
                        Else
                            lineList.Add(String.Format(htmlRowPosition, "", "", "", ""))
                        End If
                    Next


                End If


                Dim linesCount As Integer = 0
                ' Holds the formatted sender block. It is built on the first page and reused on
                ' this mail's later pages, and since it is declared inside the loop it starts
                ' empty for each mail.
                Dim rightTrimH As String = String.Empty
                While linesCount < lineList.Count
                    ' Skip is given the current value of linesCount, so this page keeps its own
                    ' fourteen rows even though the counter goes up before the page is enumerated.
                    Dim pageCur = lineList.Skip(linesCount).Take(14)
                    Dim generator As OBVEVO.Reports.BaseGenerator = New OBVEVO.Reports.DocumentGenerator(templateId, state.ManProcId, CreditorClaims.WorkspaceState.CurrentManagerId, state.ProcedureID, state.DebtorID, Nothing, parentId, False, False)
                    generator.MailOutRow = row
                    generator.PrepareParameters(templateId)
                    ' Adding fourteen before the parameter loop means that "linesCount <
                    ' lineList.Count" below is true only when more pages follow.
                    linesCount = linesCount + 14

                    For Each param As OBVEVO.Data.InternalDS.PropsRow In generator.Params
                        Select Case param.dataname
                            Case "mailout.post_id"
                                ' The array bound of 14 gives fifteen slots, and the format uses
                                ' the first fourteen. The track number is split only when every
                                ' character is a digit. For example, "12345" fills five cells and
                                ' leaves the rest empty, and any other character leaves all cells
                                ' empty.
                                Dim trackDigits(14) As String
                                If row.post_track_number.All(Function(ch) Char.IsDigit(ch)) Then
                                    For item As Integer = 0 To If(row.post_track_number.Length > 14, 14, row.post_track_number.Length) - 1
                                        If row.post_track_number.Length > item Then
                                            trackDigits(item) = CStr(row.post_track_number(item))
                                        End If
                                    Next
                                End If
                                param.value = String.Format(htmlCellPosition, trackDigits)
                            Case "mailout.inventory_table"
                                param.value = String.Concat(pageCur)
                            ' The item count, which is the document plus its attachments, is
                            ' printed only on the last page of a mail. Earlier pages leave it
                            ' blank.
                            Case "mailout.items_count"
                                If (linesCount < lineList.Count) Then
                                    param.value = String.Empty
                                Else
                                    param.value = filesListByPage.Count.ToString()
                                End If
                            ' On every page except the last, the declared value is blanked. The
                            ' last page keeps whatever PrepareParameters put there.
                            Case "mailout.declared_value"
                                If (linesCount < lineList.Count) Then
                                    param.value = String.Empty
                                End If
                            ' The sender text is wrapped to a width of 356 and padded to two
                            ' lines. Because the template has only two placeholders, any third or
                            ' later line is dropped.
                            Case "mailout.inventory_sender"
                                If (String.IsNullOrEmpty(rightTrimH)) Then

                                    Dim rightHeaderDescriptionList = StringUtils.DivideStringByWidth(param.value, 356, lineFont)

                                    While (rightHeaderDescriptionList.Count < 2)
                                        rightHeaderDescriptionList.Add(String.Empty)
                                    End While

                                    rightTrimH = String.Format(comment, rightHeaderDescriptionList.ToArray())
                                End If
                                param.value = rightTrimH

                        End Select
                    Next

                    pageList.Add(generator.OutputWordDocument())
                End While
            Next

            ' The report name ends with the current date in yyyyMMdd form.
            Dim day As String = Now.ToString("yyyyMMdd")
            Dim reportName As String = ("Опись_вложений_ф.107" & day)

            ' A single call opens every page of every selected mail together, in the order they
            ' were generated.
            OBVEVO.Reports.BO.GenerationBO.OpenWordDocPackage(state.ManProcId, CreditorClaims.WorkspaceState.CurrentManagerId, state.ProcedureID, reportName, templateId, state.DebtorID, pageList, True, False)
        End If

    End Sub

    ''' <summary>
    ''' Creates a new outgoing-mail registry from the selection. Mails already sent through the
    ''' postal API (a non-empty rpss_id) are left out, mails already in a registry are listed but
    ''' not added, and only the rest are linked. If the user cancels the registry form that follows,
    ''' the registry and its links are removed again.
    ''' </summary>
    Private Sub DoCreateMailRegistry()
        Try
            If Common.g_IsProPlus AndAlso Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(CreditorClaims.WorkspaceState.CurrentUser, AMAState.ProjectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Create) Then
                Alert.Warning(AMAState.MainForm, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel)
                Exit Sub
            End If
        Catch ex As Exception
            log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
        End Try

        If AMAState.SelectedRows.Count = 0 Then
            Alert.Warning(AMAState.MainForm, "Для создания реестра выделите хотя бы одну запись.")
            Return
        End If

        If Not RussianPostHelper.HasMixedDeclaredAmounts(AMAState.SelectedRows) Then
            Alert.Warning(AMAState.MainForm, "Невозможно создать реестр." & vbNewLine &
                          "В одном реестре не могут находиться Исходящие c указанной и неуказанной объявленной ценностью")
            Return
        End If

        ' rows is a lazy query over SelectedRows. The filter below and every later Count or For
        ' Each run it again over the current selection.
        Dim rows As IEnumerable(Of MailOutRow) = AMAState.SelectedRows.Cast(Of MailOutRow)()

        Dim any = rows.Any(Function(row) Not row.Isrpss_idNull() AndAlso Not String.IsNullOrEmpty(row.rpss_id))
        If any Then
            rows = rows.Where(Function(row) row.Isrpss_idNull() OrElse String.IsNullOrEmpty(row.rpss_id))
            ' Example: with five rows selected, two of which carry an rpss_id, rowsCount is 3, and
            ' GetNumEnding chooses the matching word form.
            Dim rowsCount As Integer = rows.Count
            Dim mes = "Среди выбранных исходящих есть отправления, переданные через API Почты России — они не будут включены в реестр исходящей корреспонденции." & Environment.NewLine &
                      $"Сформировать реестр исходящей корреспонденции из {rowsCount} {StringUtils.GetNumEnding(rowsCount, New String() {"документа", "документов", "документов"})}?"
            If Not Alert.YesNo(AMAState.MainForm, mes) Then Return
        End If

        Dim idList As New List(Of Guid)
        Dim msg As String = String.Empty
        Dim needAdd As Boolean = False

        For Each row As MailOutRow In rows
            ' A mail counts as already registered when it has a non-null, non-empty
            ' mail_registry_id. Its name and number are added to msg instead of to idList.
            If Not row.Ismail_registry_idNull AndAlso row.mail_registry_id <> Guid.Empty Then
                If Not row.Isdocument_nameNull Then msg &= row.document_name
                If Not row.Ismail_numberNull Then msg &= ", № исх. " & row.mail_number
                msg &= vbNewLine
            Else
                needAdd = True
                idList.Add(row.mail_id)
            End If
        Next

        If Not needAdd Then
            Alert.Warning(AMAState.MainForm, "Все указанные документы уже перенесены в реестр(ы) исходящей корреспонденции.")
            Return
        End If

        ' Assigning Nothing to a Boolean makes it False, so confirm is False unless one of the
        ' branches sets it.
        Dim confirm As Boolean = Nothing

        ' An empty msg means none of the rows was already registered. If the user has just
        ' confirmed the API question, any is True, so the short-circuit skips asking a second
        ' time.
        If msg = "" Then
            confirm = _
              any OrElse _
              Alert.YesNo(AMAState.MainForm, msg & "Создать реестр исходящей корреспонденции из " & idList.Count & " документа(ов)?")
        Else
            ' The log form gets the number of mails to add, the number of filtered rows and the
            ' list of mails already registered, and OK counts as confirmation.
            Using form As New CreditorClaims.MailOutLogForm(idList.Count, rows.Count, msg)
                confirm = (form.ShowDialog(AMAState.MainForm) = DialogResult.OK)
            End Using
        End If


        If confirm Then
            Dim ds As New MailRegistryDS
            Dim row As MailRegistryDS.MailRegistryRow = MailRegistryBO.NewMailRegistryRow(ds)
            ' The number is fetched before the row is created and is later used to find the new
            ' registry in the grid, since the grid is searched by registry_number and not by id.
            Dim registryNumber As Long = MailRegistryBO.GetNextRegistryNumber(AMAState.ManProcId)
            DBCommon.SetDbValue(row, "registry_name", "Реестр исходящей корреспонденции", DBCommon.DBTypeEnum.String)
            DBCommon.SetDbValue(row, "registry_number", registryNumber, DBCommon.DBTypeEnum.Integer)
            DBCommon.SetDbValue(row, "send_date", Now.Date, DBCommon.DBTypeEnum.Date)
            DBCommon.SetDbValue(row, "notes", String.Empty, DBCommon.DBTypeEnum.String)
            DBCommon.SetDbValue(row, "mail_count", idList.Count, DBCommon.DBTypeEnum.Integer)
            DBCommon.SetDbValue(row, "manproc_id", Util.FormatGuid(AMAState.ManProcId), DBCommon.DBTypeEnum.Guid)
            AccessInspector.SetRowAuthor(row, CreditorClaims.WorkspaceState.CurrentUser, True, CreditorClaims.WorkspaceState.CurrentUser)
            ds.MailRegistry.AddMailRegistryRow(row)
            Dim resId = MailRegistryBO.Create(ds)
            ' Every remaining mail is linked to the id returned by Create.
            For Each id In idList
                MailOutBO.AddMailOutMailRegistry(resId, id)
            Next

            ' Switching sections first is what makes SelectRegistryRow search the registry grid
            ' and not the outgoing-mail grid.
            DoCommand("MailRegistrySection")

            SelectRegistryRow(registryNumber)

            Dim docDateTimeFormForm As New MailRegistryForms.MailRegistryForm(AMAState.ManProcId, resId, CreditorClaims.WorkspaceState.CurrentUser.Id, False, True)
            ' Cancel removes everything unless the form reports IsNoReturnEnabled. The mail links
            ' are removed first, then any public record transaction the form created, and finally
            ' the registry itself.
            If (docDateTimeFormForm.ShowDialog(AMAState.MainForm) = DialogResult.Cancel And Not docDateTimeFormForm.IsNoReturnEnabled) Then
                MailOutBO.DeleteFromMailRegistry(resId, AMAState.ManProcId)
                If docDateTimeFormForm.PublicRecordId <> Guid.Empty Then
                    AccountTransactionBO.Delete(New Guid() {docDateTimeFormForm.PublicRecordId}, Nothing)
                End If
                MailRegistryBO.Delete(resId, AMAState.ManProcId)
                DoCommand("Refresh")
                Return
            Else
                If docDateTimeFormForm.IsSaveRequired Then
                    ' The postal file is generated only when the form asks for it, and it goes
                    ' through the shared MailRegistryController instance.
                    Global.Collections.MailRegistryController.MailRegistryControllerInstance.GenerateRussianPostFile(AMAState.ManProcId, resId)
                End If
            End If

            ' The refresh rebuilds the grid and clears the earlier selection, so the new registry
            ' is selected again afterwards.
            DoCommand("Refresh")
            SelectRegistryRow(registryNumber)
        End If
    End Sub

    ''' <summary>
    ''' The number comes in as a String, so the Long passed by DoCreateMailRegistry is turned into
    ''' text, and each registry_number cell is compared as text. For example, 12 matches the cell
    ''' "12". When there is no match, nothing is selected.
    ''' </summary>
    Private Sub SelectRegistryRow(registryNumber As String)
        Dim grid As Xceed.Grid.GridControl = AMAState.ContentView.ContentViewState.GridControl.Grid
        grid.SelectedRows.Clear()
        Dim resRow As Xceed.Grid.DataRow = grid.DataRows.Cast(Of Xceed.Grid.DataRow)().FirstOrDefault(Function(gridRow) gridRow.Cells("registry_number").Value.ToString() = registryNumber)
        If resRow IsNot Nothing Then
            grid.SelectedRows.Add(resRow)
        End If
    End Sub

    ''' <summary>
    ''' Builds a one-line description from the fields that are present, skipping null or empty ones,
    ''' and saves it as a deletion log entry. report_string is included only when include_report is
    ''' set. Example: "Исх. № 15 наименование: Act, получатель: Bank".
    ''' </summary>
    Private Sub DeleteMailLog(row As MailOutDS.MailOutRow)
        Dim msg As String = "Исх. № " & row.mail_number
        If Not row.Isdocument_nameNull Then msg &= " наименование: " & row.document_name
        If Not row.IssenderNull AndAlso Not String.IsNullOrEmpty(row.sender) Then msg &= ", получатель: " & row.sender
        If Not row.Issend_dateNull Then msg &= ", дата отправления: " & row.send_date.ToShortDateString
        If Not row.Isreceipt_dateNull Then msg &= ", дата получения: " & row.receipt_date.ToShortDateString
        If row.include_report AndAlso Not row.Isreport_stringNull AndAlso Not String.IsNullOrEmpty(row.report_string) Then
            msg &= ", формулировка для отчёта: """ & row.report_string & """"
        End If
        If Not row.IsnotesNull AndAlso Not String.IsNullOrEmpty(row.notes) Then
            msg &= ", заметки: """ & row.notes & """"
        End If
        Dim logs As New LogsController
        logs.AddLogsToRow(row, "Удалена запись ", msg, CreditorClaims.WorkspaceState.CurrentUser.Id, AMAState.ManProcId)
        logs.SaveLogsToDB(Nothing)
    End Sub

    ''' <summary>
    ''' Lite mode skips the dialog and exports the grid directly. Otherwise the dialog decides:
    ''' ExportType "0" also exports the grid, and any other value exports the current manager's mail
    ''' through a background generator with a progress window.
    ''' </summary>
    Private Sub DoExportExcel()
        Try
            If Common.g_IsProPlus AndAlso Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(CreditorClaims.WorkspaceState.CurrentUser, AMAState.ProjectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Create) Then
                Alert.Warning(AMAState.MainForm, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel)
                Exit Sub
            End If
        Catch ex As Exception
            log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
        End Try

        If (Common.g_IsLite) Then
            MyBase.DoCommand("GridReport")
            Exit Sub
        End If

        Dim form As New GARTARO.Data.CS.Documents.ExportExcel.FormExportExcel()

        If (form.ShowDialog(AMAState.MainForm) = DialogResult.OK) Then
            If (form.exportExcelModel.ExportType = "0") Then
                MyBase.DoCommand("GridReport")
            Else
                CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.ExportMailOutBySelectedProceduresOrManager, Nothing)

                Dim excelTable As New GARTARO.Data.CS.Documents.ExportExcel.MailExcelTable(CreditorClaims.WorkspaceState.CurrentManagerId, form.exportExcelModel)

                Dim exportExcelController As New GARTARO.Data.CS.Documents.ExportExcel.ExportExcelController(AMAState.MainForm, excelTable)
                Dim progress = New FormProgress("Генерация документа", exportExcelController)
                ' Generation starts before the modal progress dialog opens, so the dialog shows a
                ' process that is already running.
                exportExcelController.StartGeneratingProcess()
                progress.ShowDialog(AMAState.MainForm)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The usage statistic is sent before anything else, so it is recorded even when the permission
    ''' check stops the export. The check itself runs only when isReexportPackage is True.
    ''' </summary>
    Protected Sub ExportModulePackage(ByVal isReexportPackage As Boolean)
        DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.DM_EVRONO_ASSISTANT_SEND_DOCUMENT, Nothing)

        Dim path As String
        If isReexportPackage Then

            Try
                If Common.g_IsProPlus AndAlso Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(CreditorClaims.WorkspaceState.CurrentUser, AMAState.ProjectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Create) Then
                    Alert.Warning(AMAState.MainForm, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel)
                    Exit Sub
                End If
            Catch ex As Exception
                log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
            End Try
        End If

        ' The package is built from this procedure's outgoing-mail correspondence folder.
        path = Global.App.Interop.CorrespondenceFolders.GetMailTypeFolder(AMAState.ManProcId, DBCommon.MailTypeEnum.MailOut)

        Try
            ' An export error is only logged, not shown to the user, and the grid is refreshed
            ' whether the export succeeded or not.
            Call valvinia.[mod].evrono.binded.[Module].ExportPackage(path, False, DB.g_Connection.ConnectionString, Nothing, AMAState.ManProcId)
        Catch ex As Exception
            log.Error("Ошибка формы модуля evrono: {0}", ex)
        End Try

        DoCommand("Refresh")
    End Sub

End Class
End Namespace
