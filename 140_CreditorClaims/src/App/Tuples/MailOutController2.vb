' Runs the outgoing-mail list of the workspace. It decides which toolbar and popup commands are
' enabled for the current selection, then sends each command to a handler. Each handler opens
' dialogs, changes MailOut data through the BO classes and then runs the Refresh command again.
' Most handlers start with the same enterprise permission check and read the selection, current
' row and procedure ids from the shared AMAState. One controller is kept in a shared property so
' other code can reach it. The larger flows are the paged attachment inventory in Word, writing
' Russian Post comments, and creating a mail registry that is rolled back when its form is
' cancelled.
Imports log4net
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Data.BO.Mail
Imports OBVEVO.Domain.Mail
Imports OBVEVO.Domain.PacketRequest
Imports OBVEVO.Reports
Imports OBVEVO.Reports.BO
Imports OBVEVO.UIBase
Imports GALRIRIX.PrintEnvelopeAPI
Imports GARTARO.Common.CS
Imports GARTARO.Data.CS.AttachedFile
Imports GARTARO.Data.CS.Documents.ExportExcel
Imports GARTARO.Data.CS.Mail
Imports GARTARO.PacketRequest.Factory
Imports GARTARO.PacketRequest.Forms
Imports GARTARO.Settings
Imports GARTARO.Settings.Interfaces
Imports GARTARO.UserPermission
Imports Interop.Datamart
Imports System.IO
Imports System.Text
Imports CreditorClaims
Imports MailRegistryForms
Imports Collections
Imports App.Interop
Imports binded = valvinia.[mod].evrono.binded

Namespace App.Tuples
''' <summary>
''' Extends MailController and overrides its command hooks (EnabledCommand, DoCommand, DoMailProps,
''' DoDeleteMail and the print handlers). Any command it does not recognise is passed on to the base
''' class.
''' </summary>
Public Class MailOutController2
    Inherits MailController
    Private Shared ReadOnly log As ILog = log4net.LogManager.GetLogger(GetType(MailOutController2))

    ''' <summary>
    ''' Holds the less used actions (forms, inventory printing, adding a comment) under one menu
    ''' button. It is built once per controller and placed last in both the toolbar and popup
    ''' arrays.
    ''' </summary>
    Private ReadOnly _actionOther As Action
    ''' <summary>
    ''' Backing field of MailOutControllerInstance. Because it is shared, only the most recently
    ''' built controller can be reached through it.
    ''' </summary>
    Private Shared _mailOutControllerInstance As MailOutController2

    ''' <summary>
    ''' Stores itself as the shared instance first, so the instance is set even when the code below
    ''' returns early. It then bolds the envelope sub-action whose position equals the current
    ''' manager's default_post_address. Nothing is bolded when no manager is selected or the value
    ''' is null or negative. The value is used directly as an index into
    ''' PrintEnvelopeAction.SubActions, so 1 bolds the second sub-action.
    ''' </summary>
    Public Sub New(view As IView)
        MyBase.New(view)
        MailOutControllerInstance = Me
        _actionOther = New ActionToolbar("OtherMenu", "Ещё", String.Empty, ActionTypes.Menu, New Action() {MailActions.MailForms,
                                         MailActions.PrintInventoryAction, MailActions.AddCommentAction}) With {.IsVisibleText = True}
        If WorkspaceState.CurrentManagerId = Guid.Empty Then Return
        Dim manager As ManagerDS.ManagerRow = ManagerBO.GetById(WorkspaceState.CurrentManagerId).Manager(0)
        If manager.Isdefault_post_addressNull() OrElse (manager.default_post_address < 0) Then Return
        CType(ActionDefinitions.PrintEnvelopeAction.SubActions.Item(manager.default_post_address), ActionToolbar).FontStyle = FontStyle.Bold
    End Sub

    ''' <summary>
    ''' Builds a new ActionToolbar on every read. Its name, NewMail, is the command string that
    ''' EnabledCommand checks, and the toolbar arrays put it first.
    ''' </summary>
    Protected Overrides ReadOnly Property FirstAction As Action
        Get
            Return New ActionToolbar("NewMail", "Зарегистрировать исходящее", "TAddButton.png") With {.IsAdd = True, .IsVisibleText = True}
        End Get
    End Property

    ''' <summary>
    ''' DoCommand sends ExportExcel to DoExportExcel. The print action is left to the base class.
    ''' </summary>
    Public Overrides ReadOnly Property PrintActions As Action()
        Get
            Return {MailActions.ExportExcelAction, ActionDefinitions.PrintAction}
        End Get
    End Property

    ''' <summary>
    ''' Shadows the base Initialize. The constructor already stores the new controller in
    ''' MailOutControllerInstance, so this assignment stores the same object a second time.
    ''' </summary>
    Public Shared Shadows Sub Initialize(view As IView)
        MailOutControllerInstance = New MailOutController2(view)
    End Sub

    ''' <summary>
    ''' Written by both the constructor and Initialize. Other code reaches the current controller
    ''' through it.
    ''' </summary>
    Public Shared Property MailOutControllerInstance As MailOutController2
        Set(value As MailOutController2)
            _mailOutControllerInstance = value
        End Set
        Get
            Return _mailOutControllerInstance
        End Get
    End Property

    ''' <summary>
    ''' Returns True when any selected row has a non-null _reply value. Cast throws
    ''' InvalidCastException if a selected item is not a MailOutRow. Any exception is caught and
    ''' returns True, which keeps IsReturn disabled.
    ''' </summary>
    Private Function HasSelectedReplies() As Boolean
        Try
            Return AMAState.SelectedRows.Cast(Of MailOutDS.MailOutRow)().Any(Function(mailRow) Not mailRow.Is_replyNull())
        Catch ex As Exception
            Return True
        End Try
    End Function
    ''' <summary>
    ''' Covers only the commands this controller owns. Every other command gets its enabled state
    ''' from MailController.
    ''' </summary>
    Public Overrides Function EnabledCommand(commandName As String) As Boolean

        ' Every command handled here needs a selected procedure. NewMail needs nothing more, so
        ' its Case is empty and flag stays as it is here.
        Dim flag = AMAState.IsProcedureSelected
        Select Case commandName
            Case "NewMail"
            Case "ShowMailProps"
                flag = flag AndAlso AMAState.IsHasSelection
            Case "CopyMail"
                flag = flag AndAlso AMAState.IsHasSelection
            Case "DeleteMail"
                flag = flag AndAlso AMAState.IsHasSelection
            Case "Print"
                flag = flag AndAlso AMAState.IsHasSelection
            Case "PrintEnvelope"
                flag = flag AndAlso AMAState.IsHasSelection
            Case "AddComment"
                flag = flag AndAlso AMAState.IsHasSelection
            Case "PrintInventory"
                flag = flag AndAlso AMAState.IsHasSelection
            Case "IsReturn"
                ' A return mark can be toggled only while none of the selected rows has a reply.
                flag = flag AndAlso AMAState.IsHasSelection AndAlso (Not HasSelectedReplies())
            Case "CreateMailRegistry"
                flag = flag AndAlso AMAState.IsHasSelection
            Case "ResponseToMailOut"
                flag = flag AndAlso AMAState.IsHasSelection
            ' Commands not listed here, including ToPacketRequest, ToBankOut and ExportExcel, take
            ' their enabled state from the base class.
            Case Else
                Return MyBase.EnabledCommand(commandName)
        End Select

        Return flag
    End Function

    Public Overrides Sub DoCommand(commandName As String)
        ' The toolbar's enablement rule is enforced again here, so a command called directly
        ' without a selection does nothing.
        If Not EnabledCommand(commandName) Then Return
        ' Handlers often call DoCommand("Refresh") themselves. That nested call's Finally resets
        ' the cursor to default before the outer command has finished.
        GAppContext.Instance.MainForm.Cursor = Cursors.WaitCursor
        Try
            Select Case commandName
                Case "CreateMailRegistry"
                    DoCreateMailRegistry()
                Case "CopyMail"
                    CopyMail()
                Case "IsReturn"
                    DoIsReturn()
                Case "ResponseToMailOut"
                    RegisterResponse()
                Case "ToPacketRequest"
                    ShowPacketRequest()
                Case "ToBankOut"
                    ExportPackage(True)
                Case "ExportExcel"
                    DoExportExcel()
                Case Else
                    MyBase.DoCommand(commandName)
            End Select
        Catch ex As Exception
            ' An exception from any handler is shown in an error box and does not reach the
            ' caller.
            Alert.ShowErrorBox(ex)
        Finally
            GAppContext.Instance.MainForm.Cursor = Cursors.Default
        End Try
    End Sub

    Public Overrides ReadOnly Property ToolbarActions As Action()
        Get
            ' The bank-out (EVRONO) action appears only when IsShowEVRONO is enabled in the
            ' settings.
            If CType(CommonSettings.AMASettings, IAMAPSettings).IsShowEVRONO Then
                Return {FirstAction, MailActions.ResponseToMailOutAction, MailActions.PacketRequestAction, MailActions.ToBankOutAction, MailActions.CopyMailAction, ActionDefinitions.PrintEnvelopeAction,
                        MailActions.DeleteMailAction, MailActions.MailRegistryAction, _actionOther}
            Else
                Return {FirstAction, MailActions.ResponseToMailOutAction, MailActions.PacketRequestAction, MailActions.CopyMailAction, ActionDefinitions.PrintEnvelopeAction,
                        MailActions.DeleteMailAction, MailActions.MailRegistryAction, _actionOther}
            End If
        End Get
    End Property

    Public Overrides ReadOnly Property PopupActions As Action()
        Get
            ' Uses the same EVRONO switch as the toolbar. This list starts with the properties
            ' action instead of FirstAction and puts bank-out after the response action.
            If CType(CommonSettings.AMASettings, IAMAPSettings).IsShowEVRONO Then
                Return {MailActions.ShowMailPropsAction, MailActions.CopyMailAction, ActionDefinitions.PrintEnvelopeAction, MailActions.ResponseToMailOutAction, MailActions.ToBankOutAction, MailActions.DeleteMailAction, _actionOther}
            Else
                Return {MailActions.ShowMailPropsAction, MailActions.CopyMailAction, ActionDefinitions.PrintEnvelopeAction, MailActions.ResponseToMailOutAction, MailActions.DeleteMailAction, _actionOther}
            End If
        End Get
    End Property

    ''' <summary>
    ''' Opens MailOutForm for a new record or for the current row. New records need the Create
    ''' permission, but editing skips the permission check.
    ''' </summary>
    Protected Overrides Sub DoMailProps(isNew As Boolean)
        Dim mailoutid As Guid
        If isNew Then
            Try
                ' The permission check only applies when g_IsEnterprise is set. Without enough
                ' rights the user is warned and nothing else happens.
                If Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, AMAState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
                    Alert.Warning(AMAState.MainForm, PermissionChecker.NotEnoughEmplAccessLevel())
                    Return
                End If
            Catch ex As Exception
                ' If the permission check itself throws, the error is logged and the operation
                ' stops without any message to the user.
                log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
                Return
            End Try
            ' Guid.Empty is passed as the mail id for a new record. Otherwise the current row's
            ' mail_id is passed.
            mailoutid = Guid.Empty
        Else
            mailoutid = CType(AMAState.CurrentRow, MailOutDS.MailOutRow).mail_id
        End If
        Dim mailForm As New MailOutForm(AMAState.ManProcId, mailoutid, WorkspaceState.CurrentUser.Id, Guid.Empty, False, False, Nothing, 0)
        mailForm.ShowDialog(AMAState.MainForm)
        ' Refresh runs whatever the dialog returned, so a cancelled edit also reloads the grid.
        DoCommand("Refresh")
    End Sub
    ''' <summary>
    ''' Opens MailOutForm based on the current row and, after a successful save, selects the new
    ''' copy in the grid.
    ''' </summary>
    Private Sub CopyMail()
        Try
            If Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, AMAState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
                Alert.Warning(AMAState.MainForm, PermissionChecker.NotEnoughEmplAccessLevel())
                Return
            End If
        Catch ex As Exception
            log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
            Return
        End Try

        Dim mailOutId = CType(AMAState.CurrentRow, MailOutDS.MailOutRow).mail_id
        ' The only argument that differs from the edit call in DoMailProps is the fifth one, True.
        Dim mailForm As New MailOutForm(AMAState.ManProcId, mailOutId, WorkspaceState.CurrentUser.Id, Guid.Empty, True, False, Nothing, 0)
        If mailForm.ShowDialog(AMAState.MainForm) <> DialogResult.OK Then Return
        ' Refresh must run before the lookup below, because the copied record appears in the grid
        ' only after the reload.
        DoCommand("Refresh")
        ' выделяем добавленную запись
        AMAState.GridContentView.ContentViewGrid.Grid.SelectedRows.Clear()
        ' The form's new mail id is matched against the grid column named by IndexColumnName. If
        ' no row matches, the selection stays empty.
        Dim row = GridRowHelper.FindRowById(AMAState.GridContentView.ContentViewGrid.Grid, mailForm.GetCurrentMailId(),
                                                AMAState.GridContentView.ContentViewState.IndexColumnName)
        If row Is Nothing Then Return
        AMAState.GridContentView.ContentViewGrid.Grid.SelectedRows.Add(row)
        AMAState.GridContentView.ContentViewGrid.Grid.CurrentRow = row
    End Sub

    ''' <summary>
    ''' Flips is_return on every selected row and saves them in one Update call. This handler checks
    ''' the Update operation instead of Create.
    ''' </summary>
    Private Sub DoIsReturn()
        Try
            If Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, AMAState.ProjectGroup, AppCommands.CommonEmployer.Update) Then
                Alert.Warning(AMAState.MainForm, PermissionChecker.NotEnoughEmplAccessLevel())
                Return
            End If
        Catch ex As Exception
            log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
            Return
        End Try
        Dim mailDataSet As MailOutDS = Nothing
        ' Each row flips on its own. If one returned and one not-returned row are selected, both
        ' change, so the selection stays mixed.
        For Each mailDeliveryRow As MailOutDS.MailOutRow In AMAState.SelectedRows
            ' Only the first row's DataSet is kept and passed to Update. Changes to rows that
            ' belong to any other DataSet are not part of that call.
            If mailDataSet Is Nothing Then mailDataSet = CType(mailDeliveryRow.Table.DataSet, MailOutDS)
            mailDeliveryRow.is_return = Not mailDeliveryRow.is_return
        Next

        ' With no selection the DataSet stays Nothing, so nothing is saved and no refresh runs.
        If (Not mailDataSet Is Nothing) Then
            MailOutBO.Update(mailDataSet, Nothing, Nothing)
            DoCommand("Refresh")
        End If
    End Sub

    ''' <summary>
    ''' Opens MailInPropsForm for a reply to exactly one selected outgoing record.
    ''' </summary>
    Protected Sub RegisterResponse()
        Try
            If Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, AMAState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
                Alert.Warning(AMAState.MainForm, PermissionChecker.NotEnoughEmplAccessLevel())
                Return
            End If
        Catch ex As Exception
            log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
            Return
        End Try
        ' EnabledCommand already blocks an empty selection. These checks add the single-row rule
        ' and give the user a message for each case.
        If AMAState.SelectedRows.Count > 1 Then
            Alert.Warning(AMAState.MainForm, "Выбрано несколько исходящих, для регистрации ответа выберите одно исходящее")
            Return
        End If
        If AMAState.SelectedRows.Count = 0 Then
            Alert.Warning(AMAState.MainForm, "Выберите исходящее, на которое требуется зарегистрировать ответ")
            Return
        End If
        ' The current outgoing row's mail_id goes in as the fourth argument, and Guid.Empty goes
        ' in as the second.
        Dim mailInForm = New MailInPropsForm(AMAState.ManProcId, Guid.Empty, WorkspaceState.CurrentUser.Id, CType(AMAState.CurrentRow, MailOutDS.MailOutRow).mail_id, False)
        If mailInForm.ShowDialog(AMAState.MainForm) = DialogResult.OK Then
            DoCommand("Refresh")
            ' SendDocumentsArchive runs only when the dialog returns OK, and only after the grid
            ' has been refreshed.
            MailInController.SendDocumentsArchive(AMAState.ManProcId)
        End If
    End Sub

    ''' <summary>
    ''' Chooses between two packet-request dialogs. The choice depends on the procedure type and the
    ''' UseOldPacketRequest setting.
    ''' </summary>
    Protected Sub ShowPacketRequest()
        ' The union form is used only when ProcedureForPhysical is true for the procedure and the
        ' old form is not forced in Settings.
        If DBCommon.ProcedureForPhysical(AMAState.ProcedureID) AndAlso Not Settings.Instance.UseOldPacketRequest Then
            Dim bridge = New PacketRequestBridge(WorkspaceState.CurrentManagerId, AMAState.DebtorID, AMAState.ManProcId,
                                                         AMAState.ProcedureID, AMAState.MainForm)
            Dim toPacketRequest = CType(PacketRequestFactory.ExternalFactory.BuildUnionPacketRequestExternal(DB.g_Connection, bridge, Nothing, False), UnionPacketRequestExternal)
            Using requestForm = New UnionPacketRequestForm(toPacketRequest, OBVEVO.WebForms.Helpers.PathHelper.FormsPath, PacketRequestKind.KO)
                ' The bridge gets the request form as its owner window before the form is shown.
                bridge.SetOwnerWindow(requestForm)
                Dim result = requestForm.ShowDialog(AMAState.MainForm)
                ' DialogResult.None is the only result that skips the refresh, so Cancel still
                ' reloads the grid here. The older form below refreshes only on OK.
                If result = DialogResult.None Then Return
                DoCommand("Refresh")
            End Using

        Else
            Dim formAddWorksheetRecord = New PacketRequestForm(AMAState.ManProcId, PartyKind.Debtor, Nothing)
            If formAddWorksheetRecord.ShowDialog(AMAState.MainForm) <> DialogResult.OK Then Return
            DoCommand("Refresh")
        End If
    End Sub

    ''' <summary>
    ''' Deletes every selected outgoing record after one confirmation, then cleans up the related
    ''' data for each row in turn.
    ''' </summary>
    Protected Overrides Sub DoDeleteMail()
        Try
            ' This handler checks the Delete operation.
            If Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, AMAState.ProjectGroup, AppCommands.CommonEmployer.Delete) Then
                Alert.Warning(AMAState.MainForm, PermissionChecker.NotEnoughEmplAccessLevel())
                Return
            End If
        Catch ex As Exception
            log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
            Return
        End Try

        ' The noun ending follows the selection size: one row gives "запись", two or more give
        ' "записи".
        If Alert.YesNo(AMAState.MainForm, String.Format("Вы уверены, что хотите удалить запис{0} из реестра?", IIf(AMAState.SelectedRows.Count > 1, "и", "ь"))) Then
            For Each mailOutRow As MailOutDS.MailOutRow In AMAState.SelectedRows

                ' Incoming mail is cleared by this mail_id before the outgoing record is deleted.
                MailInBO.ClearReplyByMailOutId(AMAState.ManProcId, mailOutRow.mail_id)

                MailOutBO.Delete(mailOutRow.mail_id)

                ' Locates the attachment folder from manproc_id, mail_id and the MailOut type, and
                ' removes it after the database delete.
                AttachedFileHelper.TryDeleteFolder(AttachedFileHelper.GetCurrentFilesPath(mailOutRow.manproc_id, mailOutRow.mail_id, DBCommon.MailTypeEnum.MailOut), AMAState.MainForm)

                If Not mailOutRow.Ismail_registry_idNull() Then
                    ' Each deleted record that belongs to a registry lowers that registry's stored
                    ' mail count by one. The count is written only when it is above zero, so 3
                    ' becomes 2 and 0 stays 0.
                    Dim cnt As Integer = MailRegistryBO.GetMailCountByRegistryId(AMAState.ManProcId, mailOutRow.mail_registry_id)
                    If cnt > 0 Then
                        MailRegistryBO.UpdateMailCountByRegistryId(AMAState.ManProcId, mailOutRow.mail_registry_id, cnt - 1)
                    End If
                End If

                ' VB's And evaluates both sides, so CanUseService is called even for rows with an
                ' empty russian_post_id. The user is asked for each such row. Answering No leaves
                ' the shipment in the batch, but the local record is deleted anyway.
                If mailOutRow.russian_post_id <> String.Empty And RussianPostHelper.CanUseService() Then

                    Dim mes As String = $"Исходящее №{mailOutRow.mail_number} включенно в партию отправления на сайте Почта России. {vbCrLf}{vbCrLf} Удалить отправление из партии?"

                    If Alert.YesNo(AMAState.MainForm, mes) Then
                        RussianPostBatchService.DeleteShipments(New List(Of String)({mailOutRow.russian_post_id}))
                    End If

                End If

                ' The deletion is written to the audit log only when log saving is on and
                ' Launcher.Host.MaxDebtors is 0.
                If Settings.Instance.ASaveLog AndAlso Launcher.Host.MaxDebtors = 0 Then
                    ' LogsDeleteRow reads the row in memory, which still holds its values after
                    ' the database delete above.
                    LogsDeleteRow(mailOutRow)
                End If
            Next
            ' One refresh runs after the whole loop, not one per row.
            DoCommand("Refresh")
        End If
    End Sub

#Region "Печать"
    ''' <summary>
    ''' Passes the whole selection to ReportBO.PrintMailOutList after the Create permission check.
    ''' </summary>
    Protected Overrides Sub DoPrint()
        Try
            If Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, AMAState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
                Alert.Warning(AMAState.MainForm, PermissionChecker.NotEnoughEmplAccessLevel())
                Return
            End If
        Catch ex As Exception
            log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
            Return
        End Try
        ReportBO.PrintMailOutList(AMAState.SelectedRows)
    End Sub

    ''' <summary>
    ''' Builds one envelope data item per selected row and shows them all in one print preview. The
    ''' kind argument picks which address is used.
    ''' </summary>
    Protected Overrides Sub DoPrintEnvelope(kind As AddressKind)
        If WorkspaceState.CurrentManagerId = Guid.Empty Then
            Alert.Warning(AMAState.MainForm, "Нужно выбрать процедуру")
            Return
        End If

        Try
            If Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, AMAState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
                Alert.Warning(AMAState.MainForm, PermissionChecker.NotEnoughEmplAccessLevel())
                Return
            End If
        Catch ex As Exception
            log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
            Return
        End Try

        If AMAState.SelectedRows.Count <= 0 Then
            Return
        End If
        Dim i As Int32
        ' The debtor row is loaded once and shared by every envelope.
        Dim rowDeptor As DeptorDS.DeptorRow = DeptorBO.GetById(AMAState.DebtorID).Deptor(0)
        Dim _data() As GALRIRIX.PrintEnvelope.Data
        ' The array is sized to the selection, and i fills it in selection order.
        ReDim _data(AMAState.SelectedRows.Count - 1)
        i = 0
        ' Starts False, and CreateFromMailOut is the only call that receives it. If it is True
        ' after the loop, one address warning is shown for the whole batch.
        Dim isCorrectSize = False
        For Each mailout As MailOutDS.MailOutRow In AMAState.SelectedRows
            _data(i) = EnvelopeBuilder.CreateFromMailOut(WorkspaceState.CurrentManagerId, AMAState.ProcedureID, rowDeptor, mailout, kind, isCorrectSize)
            i = i + 1
        Next

        If isCorrectSize Then EnvelopeBuilder.ShowAddressWarning(Nothing)

        GALRIRIX.PrintEnvelopeAPI.PrintEnvelope.ShowPrintPreview(AMAState.MainForm, _data)
    End Sub

    Protected Overrides Sub DoPrintInventory()
        Try
            If Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, AMAState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
                Alert.Warning(AMAState.MainForm, PermissionChecker.NotEnoughEmplAccessLevel())
                Return
            End If
        Catch ex As Exception
            log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
            Return
        End Try
        ' Statistics are sent only after the report has been generated. If generation throws,
        ' DoCommand shows the error and no statistic is sent.
        GenerateInventoryReport(AMAState)
        CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.PrintInventoryAttachmentsDocument, Nothing)
    End Sub

    Protected Overrides Sub DoAddComment()
        Try
            If Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, AMAState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
                Alert.Warning(AMAState.MainForm, PermissionChecker.NotEnoughEmplAccessLevel())
                Return
            End If
        Catch ex As Exception
            log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
            Return
        End Try

        ' Passes this controller's AMAState to the shared method. The inventory uses the same
        ' pattern.
        AddCommentToSelected(AMAState)
    End Sub

    ''' <summary>
    ''' Asks for one comment and writes it to russian_post_comment on every selected record that
    ''' still exists. If any record already has a comment, the user chooses to replace it, append to
    ''' it or cancel.
    ''' </summary>
    Public Shared Sub AddCommentToSelected(state As WorkspaceState)
        If state.SelectedRows.Count <= 0 Then
            Return
        End If
        Dim coment As String = String.Empty
        ' The selected count is passed to the comment form. Any result other than OK ends the
        ' method before the database is touched.
        Using commentForm = New FormMailOutComment(state.SelectedRows.Count)
            commentForm.ShowDialog(state.MainForm)
            If commentForm.DialogResult <> DialogResult.OK Then
                Return
            End If
            ' Trimming happens before the emptiness test further down.
            coment = commentForm.Comment.Trim()
        End Using

        ' Only line feeds become spaces and carriage returns stay. For example "a" & vbCrLf & "b"
        ' becomes "a" & vbCr & " b".
        Dim newComment As String = coment.Replace(Chr(10), " ")
        Dim listRows = New List(Of MailOutDS.MailOutRow)

        Dim isRouteCommentExists = False
        For Each r As MailOutDS.MailOutRow In state.SelectedRows
            ' Each row is read again from the database, so the existing-comment test sees stored
            ' values rather than the grid's values. Rows that no longer exist are skipped and get
            ' no comment.
            Dim dataMailOut = MailOutBO.GetByManProcIdAndMailId(r.manproc_id, r.mail_id)
            Dim row = dataMailOut.MailOut.FirstOrDefault()
            If row Is Nothing Then
                Continue For
            End If
            If Not String.IsNullOrWhiteSpace(row.russian_post_comment) Then
                isRouteCommentExists = True
            End If
            listRows.Add(row)
        Next

        Dim ResultToQuestionIsExistindCommentAboutMailOut As MailOutCommentStatus
        If isRouteCommentExists Then
            ' The question lists only the records whose reloaded comment is non-empty.
            Dim message As String = MessageOfExistsRouteComment(listRows.Where(Function(mailRow) Not String.IsNullOrEmpty(mailRow.russian_post_comment)).ToList())

            Dim maxWidth As Integer = FormCustomDialog.GetMaxWidth(CType(AMABaseController.Instance, MainController).AMAState.MainForm, 150)
            ' The Yes button means replace and the No button means append.
            Dim dialog As FormCustomDialog = New FormCustomDialog(Application.ProductName, message, "Да, заменить", "Нет, добавить к существующему", SystemIcons.Question, maxWidth, 0, False, True)
            dialog.ShowDialog(state.MainForm)

            ' Cancel ends the method before any row is written.
            Select Case dialog.CustomDialogResult
                Case FormCustomDialog.CustomDialogResults.Cancel
                    Exit Sub
                Case FormCustomDialog.CustomDialogResults.Yes
                    ResultToQuestionIsExistindCommentAboutMailOut = MailOutCommentStatus.Rewrite
                Case FormCustomDialog.CustomDialogResults.No
                    ResultToQuestionIsExistindCommentAboutMailOut = MailOutCommentStatus.Append
            End Select
        End If


        'Добавление комментария в базу
        If Not String.IsNullOrWhiteSpace(coment) Then
            ' The replace-or-append question comes before the emptiness check, so an empty comment
            ' can still bring up the dialog and then write nothing.
            For Each row As MailOutDS.MailOutRow In listRows
                ' A row without a comment always gets just the new text. The user's choice only
                ' affects rows that already have one.
                If isRouteCommentExists Then
                    If Not String.IsNullOrWhiteSpace(row.russian_post_comment) Then
                        Select Case ResultToQuestionIsExistindCommentAboutMailOut
                            Case MailOutCommentStatus.Rewrite
                                ' Each row is saved separately. A failure on one row is logged and
                                ' shown, and the loop continues with the rest.
                                ReplaceCommentInMailOut(row.mail_id, newComment)
                            Case MailOutCommentStatus.Append
                                ' Append keeps the old text and adds the new text on its own line.
                                ' For example "old" and "new" become "old" & vbCrLf & "new".
                                Dim result As String = $"{row.russian_post_comment}{vbCrLf}{newComment}"
                                ReplaceCommentInMailOut(row.mail_id, result)
                        End Select
                    Else
                        ReplaceCommentInMailOut(row.mail_id, newComment)
                    End If
                Else
                    ReplaceCommentInMailOut(row.mail_id, newComment)
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Builds the question text. With one row the sentence is singular and names that mail_number.
    ''' With several rows the numbers are joined by ", " and the last one is followed by a space, so
    ''' 12, 15 and 20 give "№12, 15, 20 " before the closing phrase.
    ''' </summary>
    Private Shared Function MessageOfExistsRouteComment(rows As List(Of MailOutDS.MailOutRow)) As String
        Dim builder As StringBuilder = New StringBuilder()
        If rows.Count = 1 Then
            Dim mailRow As MailOutDS.MailOutRow = rows.FirstOrDefault()
            builder.Append(String.Format("В исходящем №{0} уже имеется комментарий.", mailRow.mail_number) & vbLf & "Заменить его новым?")
        Else
            Dim countLoop As Integer = rows.Count
            builder.Append("В исходящих №")
            For Each mail As MailOutDS.MailOutRow In rows
                countLoop -= 1

                builder.Append(If(countLoop <> 0, String.Format("{0}, ", mail.mail_number), $"{mail.mail_number} "))
            Next
            builder.Append(" уже имеются комментарии." & vbLf & "Заменить их новыми?")
        End If

        Return builder.ToString()
    End Function

    ''' <summary>
    ''' Reads the record again by id, sets russian_post_comment through SetDbValue and saves the
    ''' whole DataSet. Each call therefore does one read and one write. An exception is caught here,
    ''' so the caller's loop goes on with the next row.
    ''' </summary>
    Private Shared Sub ReplaceCommentInMailOut(mailOutId As Guid, newtext As String)

        Try
            Dim mailDataSet As MailOutDS = MailOutBO.GetById(mailOutId)
            Dim curRow As MailOutDS.MailOutRow = mailDataSet.MailOut.FindBymail_id(mailOutId)

            DBCommon.SetDbValue(curRow, "russian_post_comment", newtext, DBCommon.DBTypeEnum.String)

            MailOutBO.Update(mailDataSet, Nothing, Nothing)
        Catch ex As Exception
            ' Errors are logged and shown to the user, so an unsaved comment is not missed.
            log.ErrorFormat("Ошибка при добавлении комментария для исходящего: {0}", ex)
            Alert.ShowErrorBox(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the attachment inventory for each selected record. The record's own document and its
    ''' .doc attachments are split into table lines and grouped into pages of 14 rows. One Word
    ''' document is produced per page, and all pages of all records open as one package.
    ''' </summary>
    Public Shared Sub GenerateInventoryReport(state As WorkspaceState)
        If state.SelectedRows.Count <= 0 Then
            Return
        End If

        ' Collects the Word output of every page of every record in order.
        Dim reportsWordDocument As ArrayList = New ArrayList()

        Dim rptgroup As Guid = Util.ConvertLongToGuid(497)
        Dim instance_id As Guid = Guid.Empty
        ' The same font is passed to every DivideStringByWidth call, so where lines break depends
        ' on it and on the widths 312 and 356.
        Dim reportFont = New Font(New FontFamily("Times New Roman"), 8)
        ' Fourteen cells filled one character per cell by the mailout.post_id parameter.
        Dim tableTextTemplate As String = "<td>{0}</td>
						                           <td>{1}</td>
						                           <td>{2}</td>
						                           <td>{3}</td>
						                           <td>{4}</td>
						                           <td>{5}</td>
						                           <td>{6}</td>
						                           <td>{7}</td>
						                           <td>{8}</td>
						                           <td>{9}</td>
						                           <td>{10}</td>
						                           <td>{11}</td>
						                           <td>{12}</td>
						                           <td>{13}</td>"

        ' The three row templates share four columns: item number, text line, sheet count and
        ' declared amount. rowtitle adds the top border for a page's first row, rowEnd adds the
        ' bottom border for its last row, and rowNormal is used for the rows between.
        Dim rowtitle As String = "<tr>
                                                    <td style=""font-size: 8pt; border-left: 1.5pt solid black; border-top: 1.5pt solid black;"" align=""center"">{0}</td>
                                                    <td style=""font-size: 8pt; border-top: 1.5pt solid black; text-align: justify;"">{1}</td>
                                                    <td style=""font-size: 8pt; border-top: 1.5pt solid black;"" align=""right"">{2}</td>
                                                    <td style=""font-size: 8pt; border-right: 1.5pt solid black; border-top: 1.5pt solid black;"" align=""right"">{3}</td>
                                                </tr>"

        Dim rowNormal As String = "<tr>
                                                    <td style=""font-size: 8pt; border-left: 1.5pt solid black;"" align=""center"">{0}</td>
                                                    <td style=""font-size: 8pt; text-align: justify;"">{1}</td>
                                                    <td style=""font-size: 8pt;"" align=""right"">{2}</td>
                                                    <td style=""font-size: 8pt; border-right: 1.5pt solid black;"" align=""right"">{3}</td>
                                                </tr>"

        Dim rowEnd As String = "<tr>
                                                   <td style=""font-size: 8pt; border-bottom: 1.5pt solid black; border-left: 1.5pt solid black;"" align=""center"">{0}</td>
                                                   <td style=""font-size: 8pt; border-bottom: 1.5pt solid black; text-align: justify;"">{1}</td>
                                                   <td style=""font-size: 8pt; border-bottom: 1.5pt solid black;"" align=""right"">{2}</td>
                                                   <td style=""font-size: 8pt; border-bottom: 1.5pt solid black; border-right: 1.5pt solid black;"" align=""right"">{3}</td>
                                               </tr>"

        ' Two ruled lines for the sender text. Only the first two pieces of the split are placed
        ' in it.
        Dim templateNotesTable As String = "<tr height=""15"">
                                                          <td style=""font-size: 8pt; border-bottom: 0.5pt solid black;"">{0}</td>
                                                       </tr>
                                                       <tr height=""15"">
                                                          <td style=""font-size: 8pt; border-bottom: 0.5pt solid black;"">{1}</td>
                                                       </tr>"
        ' Uses the current culture's group separator and two decimals, so 1234.5 shows as 1,234.50
        ' where the culture groups with a comma and uses a point for decimals.
        Dim declared_amount As String = "{0:#,0.00}"

        For Each mailoutrow As MailOutDS.MailOutRow In state.SelectedRows
            Dim folder As String = AttachedFileHelper.GetCurrentFilesPath(state.ManProcId, mailoutrow.mail_id, DBCommon.MailTypeEnum.MailOut)
            ' Creating the folder first means GetFiles does not fail for a record that has no
            ' attachments yet. An existing folder is left as it is.
            IO.Directory.CreateDirectory(folder)
            ' Under .NET's matching rules, a three-letter extension pattern such as *.doc also
            ' matches longer extensions such as .docx.
            Dim allDoc() As String = Directory.GetFiles(folder, "*.doc")
            allDoc = allDoc.Select(Function(filePath) Path.GetFileName(filePath)).ToArray()
            Dim iCountDoc As Integer = allDoc.Length

            ' The list always starts with the record's document_name, followed by one entry per
            ' attached file with its extension removed. Its Count is the number printed in
            ' mailout.items_count.
            Dim listDoc = New List(Of String)
            listDoc.Add(mailoutrow.document_name)
            Dim count As Integer = 1

            If iCountDoc > 0 Then
                For Each d As String In allDoc
                    ' InStrRev finds the last dot, so "act.v2.doc" becomes "act.v2".
                    Dim pos As Int32 = InStrRev(d, ".")
                    If pos > 0 Then
                        listDoc.Add(Left(d, pos - 1))
                    End If
                Next
            End If

            Dim listString = New List(Of String)
            Dim remainder As Integer

            For Each s As String In listDoc
                ' Splits one name into lines that each fit the given width in reportFont.
                Dim listRow As List(Of String) = StringUtils.DivideStringByWidth(s, 312, reportFont)

                ' A name is cut to 14 lines so it always fits on one page. Any lines after the
                ' 14th are dropped.
                If listRow.Count > 14 Then
                    listRow = New List(Of String)(listRow.Take(14))
                End If

                ' remainder is the number of rows already used on the current page.
                Math.DivRem(listString.Count, 14, remainder)

                ' If the name would cross a page break, the current page is padded with blank
                ' rows, the last one rowEnd, so the name starts on a new page. For example, with 3
                ' rows used and a 12-line name, 3+12 is more than 14, so 11 blank rows are added
                ' and remainder becomes 0.
                If remainder + listRow.Count > 14 Then
                    Dim iRows As Integer = 14 - remainder
                    For i As Integer = 1 To iRows
                        If i = iRows Then
                            listString.Add(String.Format(rowEnd, "", "", "", ""))
                        Else
                            listString.Add(String.Format(rowNormal, "", "", "", ""))
                        End If
                    Next
                    Math.DivRem(listString.Count, 14, remainder)
                End If

                Dim flagFirstString As Boolean = False
                For Each item As String In listRow
                    ' The declared amount goes only into the first line of the first name, the
                    ' record's own document. That line always starts a page, because listString is
                    ' empty when it is added.
                    Dim declAmount = If(remainder = 0 AndAlso count = 1, String.Format(declared_amount, mailoutrow.declared_amount), String.Empty)
                    Dim itemOnTitle As String = String.Empty
                    Dim itemOnTitleSheetCount = String.Empty
                    ' Only the first line of each name gets the item number and the sheet count
                    ' "1". Continuation lines leave those cells empty.
                    If Not flagFirstString Then
                        itemOnTitle = count.ToString()
                        itemOnTitleSheetCount = "1"
                        flagFirstString = True
                    End If
                    ' The border style depends on the row's position on its page, not on its
                    ' position within the name.
                    If remainder = 0 Then
                        listString.Add(String.Format(rowtitle, itemOnTitle, item, itemOnTitleSheetCount, declAmount))
                    ElseIf remainder = 13 Then
                        listString.Add(String.Format(rowEnd, itemOnTitle, item, itemOnTitleSheetCount, declAmount))
                    Else
                        listString.Add(String.Format(rowNormal, itemOnTitle, item, itemOnTitleSheetCount, declAmount))
                    End If
                    ' remainder is recalculated after every added row so that the row style and
                    ' the padding test stay correct.
                    Math.DivRem(listString.Count, 14, remainder)
                Next
                ' count numbers the names from 1, so attachments follow the main document as 2, 3
                ' and so on.
                count += 1
            Next

            ' The last page is padded to 14 rows the same way, so listString.Count is always a
            ' multiple of 14. In the example above, 3 + 11 + 12 gives 26 rows with remainder 12,
            ' so 2 blank rows bring the total to 28, which is two pages.
            If remainder <> 0 Then
                Dim iRows As Integer = 14 - remainder
                For i As Integer = 1 To iRows
                    If i = iRows Then
                        listString.Add(String.Format(rowEnd, "", "", "", ""))
                    Else
                        listString.Add(String.Format(rowNormal, "", "", "", ""))
                    End If
                Next
            End If

            Dim item_id As Int32 = 0
            ' Declared inside the record loop, so the sender block is built once per record and
            ' reused on all its pages.
            Dim html As String = String.Empty

            ' Each pass takes the next 14 rows as one page and builds a fresh DocumentGenerator
            ' for it.
            While item_id < listString.Count

                Dim listTextString As IEnumerable(Of String) = listString.Skip(item_id).Take(14)
                Dim report As BaseGenerator = New DocumentGenerator(rptgroup, state.ManProcId, WorkspaceState.CurrentManagerId,
                                                                    state.ProcedureID, state.DebtorID,
                                                                    Guid.Empty, instance_id, False, False)

                report.MailOutRow = mailoutrow
                report.PrepareParameters(rptgroup)
                ' item_id moves forward before the parameters are filled. From here on, item_id <
                ' listString.Count means at least one more page follows this one.
                item_id += 14

                For Each prp As InternalDS.PropsRow In report.Params
                    Select Case prp.dataname
                        Case "mailout.post_id"
                            Dim phone As String() = New String(14) {}
                            ' The track number goes into the cells only if every character is a
                            ' digit. Otherwise all cells stay empty. At most the first 14
                            ' characters are used, and unset elements format as empty cells.
                            If mailoutrow.post_track_number.All(Function(x) Char.IsDigit(x)) Then
                                For i As Integer = 0 To (If(mailoutrow.post_track_number.Length > 14, 14, mailoutrow.post_track_number.Length)) - 1
                                    If mailoutrow.post_track_number.Length > i Then
                                        phone(i) = mailoutrow.post_track_number(i)
                                    End If
                                Next
                            End If

                            prp.value = String.Format(tableTextTemplate, phone)
                        Case "mailout.inventory_table"
                            ' Joins this page's 14 rows into the inventory table.
                            prp.value = String.Concat(listTextString)
                        Case "mailout.items_count"
                            ' The item count is printed only on the last page of a record. Earlier
                            ' pages leave it blank.
                            If item_id < listString.Count Then
                                prp.value = String.Empty
                            Else
                                prp.value = listDoc.Count.ToString()
                            End If
                        Case "mailout.declared_value"
                            ' The declared value is blanked on every page except the last, which
                            ' keeps the value set by PrepareParameters.
                            If item_id < listString.Count Then
                                prp.value = String.Empty
                            End If
                        Case "mailout.inventory_sender"
                            ' Built from the value PrepareParameters gives on the record's first
                            ' page. The split is padded to at least two entries so the two-line
                            ' template always has both arguments.
                            If String.IsNullOrEmpty(html) Then
                                Dim listResultString As List(Of String) = StringUtils.DivideStringByWidth(prp.value, 356, reportFont)

                                While listResultString.Count < 2
                                    listResultString.Add(String.Empty)
                                End While

                                html = String.Format(templateNotesTable, listResultString.ToArray())
                            End If
                            prp.value = html
                    End Select
                Next

                ' Each page becomes its own Word document in the package.
                reportsWordDocument.Add(report.OutputWordDocument())
            End While
        Next

        ' The package name is the inventory title followed by today's date in yyyyMMdd form.
        Dim strDate As String = Now.ToString("yyyyMMdd")
        Dim nameDoc As String = "Опись_вложений_ф.107" & strDate
        GenerationBO.OpenWordDocPackage(state.ManProcId, WorkspaceState.CurrentManagerId, state.ProcedureID,
                                        nameDoc, rptgroup, state.DebtorID, reportsWordDocument, True, False)
    End Sub
    ''' <summary>
    ''' Creates one registry from the selected records that are not yet in a registry, links them to
    ''' it and opens it for editing. If that form is cancelled, everything is undone.
    ''' </summary>
    Private Sub DoCreateMailRegistry()
        Try
            If Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, AMAState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
                Alert.Warning(AMAState.MainForm, PermissionChecker.NotEnoughEmplAccessLevel())
                Return
            End If
        Catch ex As Exception
            log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
            Return
        End Try
        If AMAState.SelectedRows.Count = 0 Then
            Alert.Warning(AMAState.MainForm, "Для создания реестра выделите хотя бы одну запись.")
            Return
        End If
        ' When HasMixedDeclaredAmounts returns False, the registry is not created and the user is
        ' warned.
        If Not RussianPostHelper.HasMixedDeclaredAmounts(AMAState.SelectedRows) Then
            Alert.Warning(AMAState.MainForm,
                          "Невозможно создать реестр." & Chr(13) & Chr(10) &
                          "В одном реестре не могут находиться Исходящие c указанной и неуказанной объявленной ценностью")
            Return
        End If

        'Создание реестра исходящей корреспонденции из N документа(ов)?
        Dim mailout_records = New List(Of Guid)
        Dim documents As String = String.Empty
        Dim flagRecord = False
        For Each mailoutrow As MailOutDS.MailOutRow In AMAState.SelectedRows
            ' Records that already have a non-empty registry id are only listed in the documents
            ' text by name and number. All other records are collected for the new registry.
            If Not mailoutrow.Ismail_registry_idNull() AndAlso mailoutrow.mail_registry_id <> Guid.Empty Then
                If Not mailoutrow.Isdocument_nameNull() Then
                    documents += mailoutrow.document_name
                End If
                If Not mailoutrow.Ismail_numberNull() Then
                    documents += ", № исх. " & mailoutrow.mail_number
                End If
                documents += vbCrLf
            Else
                flagRecord = True
                mailout_records.Add(mailoutrow.mail_id)
            End If
        Next
        ' If every selected record is already in a registry, nothing is created.
        If flagRecord = False Then
            Alert.Warning(AMAState.MainForm, "Все указанные документы уже перенесены в реестр(ы) исходящей корреспонденции.")
            Return
        End If

        Dim res As Boolean
        ' If no selected record is in a registry, documents is empty and a plain Yes/No question
        ' is asked. Otherwise MailOutLogForm shows the new and total counts together with the list
        ' of records that will be skipped.
        If documents = "" Then
            res = Alert.YesNo(AMAState.MainForm, documents & "Создать реестр исходящей корреспонденции " & "из " & mailout_records.Count & " документа(ов)?")
        Else
            Dim fCreateNewMailRegistry = New MailOutLogForm(mailout_records.Count,
                                                                    AMAState.SelectedRows.Count, documents)
            res = (fCreateNewMailRegistry.ShowDialog(AMAState.MainForm) = DialogResult.OK)
        End If

        If res Then
            ' The new registry row gets the next number for this procedure, today's date, empty
            ' notes, the count of records being linked, the procedure id and the current user as
            ' author.
            Dim mr_DS = New MailRegistryDS
            Dim row = MailRegistryBO.NewMailRegistryRow(mr_DS)
            Dim nextRegNumber As Long = MailRegistryBO.GetNextRegistryNumber(AMAState.ManProcId)
            DBCommon.SetDbValue(row, "registry_name", "Реестр исходящей корреспонденции",
                                DBCommon.DBTypeEnum.String)
            DBCommon.SetDbValue(row, "registry_number", nextRegNumber,
                                DBCommon.DBTypeEnum.Integer)
            DBCommon.SetDbValue(row, "send_date", Now.Date, DBCommon.DBTypeEnum.Date)
            DBCommon.SetDbValue(row, "notes", String.Empty, DBCommon.DBTypeEnum.String)
            DBCommon.SetDbValue(row, "mail_count", mailout_records.Count,
                                DBCommon.DBTypeEnum.Integer)
            DBCommon.SetDbValue(row, "manproc_id", Util.FormatGuid(AMAState.ManProcId),
                                DBCommon.DBTypeEnum.Guid)
            AccessInspector.SetRowAuthor(row, WorkspaceState.CurrentUser, True, WorkspaceState.CurrentUser)

            mr_DS.MailRegistry.AddMailRegistryRow(row)

            ' Create returns the new registry id, which is used to link each collected record.
            Dim mailRegistryID = MailRegistryBO.Create(mr_DS)

            For Each mailoutID As Guid In mailout_records
                MailOutBO.AddMailOutMailRegistry(mailRegistryID, mailoutID)
            Next

            DoCommand("MailRegistrySection")    'Обновить фильтрацию, т.к. могли появиться новые реестры исходящей корреспонденции

            ' Clears the grid selection and selects the row with the new registry number. It is
            ' called again after the final refresh below.
            LogsAddMailRegistryCreate(nextRegNumber)
            Dim fCreateMailOutRegistry = New MailRegistryForm(AMAState.ManProcId, mailRegistryID,
                                                              WorkspaceState.CurrentUser.Id, False, True)
            ' Cancel undoes everything unless IsNoReturnEnabled is set. The steps are: unlink the
            ' records, delete the transaction from PublicRecordId if the form created one, then
            ' delete the registry. VB's And reads IsNoReturnEnabled even when the result is not
            ' Cancel.
            If (fCreateMailOutRegistry.ShowDialog(AMAState.MainForm) = DialogResult.Cancel) And Not fCreateMailOutRegistry.IsNoReturnEnabled Then
                MailOutBO.DeleteFromMailRegistry(mailRegistryID, AMAState.ManProcId)
                If fCreateMailOutRegistry.PublicRecordId <> Guid.Empty Then
                    AccountTransactionBO.Delete(New Guid() {fCreateMailOutRegistry.PublicRecordId}, Nothing)
                End If
                MailRegistryBO.Delete(mailRegistryID, AMAState.ManProcId)
                DoCommand("Refresh")
                Return
            End If
            ' The Russian Post file is generated only when the registry form reports
            ' IsSaveRequired.
            If fCreateMailOutRegistry.IsSaveRequired Then
                MailRegistryController.MailRegistryControllerInstance.GenerateRussianPostFile(AMAState.ManProcId,
                                                                                       mailRegistryID)
            End If
            DoCommand("Refresh")
            LogsAddMailRegistryCreate(nextRegNumber)
        End If
    End Sub


    ''' <summary>
    ''' The registry number arrives as a string, so the Long from the caller is converted. Each grid
    ''' row's registry_number cell is compared as text, and the first match is selected. If nothing
    ''' matches, the selection stays empty.
    ''' </summary>
    Private Sub LogsAddMailRegistryCreate(registryNumber As String)
        Dim grid As Xceed.Grid.GridControl = AMAState.ContentView.ContentViewState.GridControl.Grid
        grid.SelectedRows.Clear()
        Dim row As Xceed.Grid.DataRow = grid.DataRows.Cast(Of Xceed.Grid.DataRow)().FirstOrDefault(Function(gridRow) gridRow.Cells("registry_number").Value.ToString() = registryNumber)

        If row Is Nothing Then Return
        grid.SelectedRows.Add(row)
    End Sub

    ''' <summary>
    ''' Builds the audit text from the fields that are present. For example, a row numbered 5 with
    ''' only a document name gives "Исх. № 5 наименование: …". report_string is added only when
    ''' include_report is set.
    ''' </summary>
    Private Sub LogsDeleteRow(row As MailOutDS.MailOutRow)
        Dim messageText As String = $"Исх. № {row.mail_number}"

        If Not row.Isdocument_nameNull() Then
            messageText += $" наименование: {row.document_name}"
        End If

        If Not row.IssenderNull() AndAlso Not String.IsNullOrEmpty(row.sender) Then
            messageText += $", получатель: {row.sender}"
        End If

        If Not row.Issend_dateNull() Then
            messageText += $", дата отправления: {row.send_date.ToShortDateString()}"
        End If

        If Not row.Isreceipt_dateNull() Then
            messageText += $", дата получения: {row.receipt_date.ToShortDateString()}"
        End If

        If row.include_report AndAlso Not row.Isreport_stringNull() AndAlso Not String.IsNullOrEmpty(row.report_string) Then
            messageText += $", формулировка для отчёта: ""{row.report_string}"""
        End If

        If Not row.IsnotesNull() AndAlso Not String.IsNullOrEmpty(row.notes) Then
            messageText += $", заметки: ""{row.notes}"""
        End If

        Dim controller = New LogsController()
        ' The log entry is added to the row and then written to the database right away.
        controller.AddLogsToRow(row, "Удалена запись ", messageText, WorkspaceState.CurrentUser.Id, AMAState.ManProcId)
        controller.SaveLogsToDB(Nothing)
    End Sub

    ''' <summary>
    ''' Either hands off to the base GridReport command or builds an Excel file in a background
    ''' process with a progress window.
    ''' </summary>
    Private Sub DoExportExcel()
        Try
            If Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, AMAState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
                Alert.Warning(AMAState.MainForm, PermissionChecker.NotEnoughEmplAccessLevel())
                Return
            End If
        Catch ex As Exception
            log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
            Return
        End Try

        ' In Lite mode the grid report is always used and the export form is never shown.
        If Common.g_IsLite Then
            MyBase.DoCommand("GridReport")
            Return
        End If

        Dim exportForm = New FormExportExcel()

        If exportForm.ShowDialog(AMAState.MainForm) <> DialogResult.OK Then
            Return
        End If
        ' Export type "0" also falls back to GridReport. Any other type builds a MailExcelTable
        ' for the current manager.
        If exportForm.exportExcelModel.ExportType = "0" Then
            MyBase.DoCommand("GridReport")
            Return
        End If

        CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.ExportMailOutBySelectedProceduresOrManager, Nothing)
        Dim mailExcel = New MailExcelTable(WorkspaceState.CurrentManagerId, exportForm.exportExcelModel)

        Dim excelController = New ExportExcelController(AMAState.MainForm, mailExcel)
        Dim flag = New FormProgress("Генерация документа", excelController)
        ' Generation starts before the progress form is shown modally, so the form tracks work
        ' that is already running.
        excelController.StartGeneratingProcess()
        flag.ShowDialog(AMAState.MainForm)
    End Sub
#End Region

    ''' <summary>
    ''' Формирование пакета для модуля EVRONO 
    ''' </summary>
    Protected Sub ExportPackage(isNew As Boolean)
        ' The statistic is sent before the permission check, so it is recorded even when the check
        ' then stops the export. With isNew False the check is skipped altogether.
        DoSendStatisticToDatamart(DMStatisticSections.DM_EVRONO_ASSISTANT_SEND_DOCUMENT, Nothing)
        If isNew Then
            Try
                If Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, AMAState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
                    Alert.Warning(AMAState.MainForm, PermissionChecker.NotEnoughEmplAccessLevel())
                    Return
                End If
            Catch ex As Exception
                log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
                Return
            End Try
        End If
        ' The module receives the procedure's folder for outgoing mail, together with the
        ' connection string and ManProcId.
        Dim alarmPack = CorrespondenceFolders.GetMailTypeFolder(AMAState.ManProcId, DBCommon.MailTypeEnum.MailOut)

        Try
            ' The module shows its export form itself, modally and centred on the screen.
            valvinia.[mod].evrono.binded.[Module].ExportPackage(alarmPack, False, DB.g_Connection.ConnectionString, Nothing, AMAState.ManProcId)
        Catch ex As Exception
            ' Errors from the module are only logged, and the grid is refreshed afterwards anyway.
            log.Error("Ошибка формы модуля evrono: {0}", ex)
        End Try

        DoCommand("Refresh")
    End Sub

End Class
End Namespace
