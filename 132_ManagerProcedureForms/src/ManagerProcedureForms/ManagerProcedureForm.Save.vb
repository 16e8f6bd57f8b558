' Saves the procedure properties dialog when OK is clicked, then keeps related data in step with
' the saved row. The save path checks permission, collects and validates the tabs, and either
' moves a recovery-mode procedure to another type or writes the row in one transaction as a create
' or an update. After the commit it runs follow-up steps whose failures only warn, because the row
' is already stored: accounts, copies of related data and files, storage folders, current
' requirements, specialist claims, the Efrsb demand and the court name. The field _formMode picks
' the branch: 1 and 3 create, 2 updates, and 3 also copies from the previous procedure.
Imports OBVEVO.ManagerProcedureSerialization
Imports GARTARO.MoveProcedure.RItoUD
Imports GARTARO.MoveProcedure.RItoUD.BO
Imports GARTARO.MoveProcedure.RItoUD.Models
Imports GARTARO.Subsidiary
Imports GARTARO.UserPermission
Imports log4net
Imports OBVEVO.UIBase
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Data.BO.FA
Imports OBVEVO.Data.DBCommon
Imports OBVEVO.FM
Imports GARTARO.AutomationEFRSB.Controllers
Imports System.IO
Imports OBVEVO.Domain.ManagerProcedure
Imports GARTARO.EFRSB.DB.Datasets
Imports GARTARO.ProcedureStatus.Data

Namespace ManagerProcedureForms
    Partial Public Class ManagerProcedureForm
        Inherits System.Windows.Forms.Form

        ''' <summary>
        ''' The permission check runs only when g_IsProPlus is set. On a denial or an error it sets
        ''' DialogResult to None, so the dialog stays open instead of closing with the button's
        ''' result.
        ''' </summary>
        Private Sub SaveProcedure(ByVal sender As Object, ByVal e As EventArgs) Handles btnOk.Click
            ' Проверка уровня доступа сотрудника только для ProPlus
            Try
                If Common.g_IsProPlus Then
                    Dim permissionCheckResult As Boolean = PermissionChecker.IsOperationAvailable(
                        WorkspaceState.CurrentUser, _projectGroup, GARTARO.Common.CS.AppCommands.ManagerProcedure.Update)
                    If Not permissionCheckResult Then
                        Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
                        Me.DialogResult = DialogResult.None
                        Exit Sub
                    End If
                End If
            Catch ex As Exception
                _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
                Alert.ShowErrorBox(ex, Nothing)
                Me.DialogResult = DialogResult.None
                Exit Sub
            End Try
            ' The Finally block below resets the cursor on every exit from this Try, including the
            ' early Exit Sub paths.
            Me.Cursor = Cursors.WaitCursor
            Try
                ' This assumes the dataset already holds one procedure row. Until FillProcedureRow
                ' runs, the row still holds the stored values that the statistic checks below
                ' compare against.
                Dim procedureRow As ManagerProcedureDS.ManagerProcedureRow = _procedureDataSet.ManagerProcedure(0)
                CollectTabData()
                If Not ValidateAllTabs() Then
                    Exit Sub
                End If
                Dim controller As MainController = CType(AMABaseController.Instance, MainController)
                ' Each statistic below fires only on a change. The stored row value must differ
                ' from 2 while the tab's current choice is 2, so an unchanged selection of 2 sends
                ' nothing.
                If Not _isEditable AndAlso _generalTab2.Manager.IsIOManager Then
                    controller.DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.SetCheckboxIOAU, Nothing)
                End If
                If _procedureDataSet.ManagerProcedure(0).beginFoundation <> 2 AndAlso _generalTab2.BeginFoundation.FoundationType = 2 Then
                    controller.DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.SelectResolutionBeginFoundationOnManProcProps, Nothing)
                End If
                If _procedureDataSet.ManagerProcedure(0).appointFoundation <> 2 AndAlso _generalTab2.ManagerAssingFoundation.FoundationType = 2 Then
                    controller.DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.SelectResolutionAppointFoundationOnManProcProps, Nothing)
                End If
                If _procedureDataSet.ManagerProcedure(0).deceased_foundation <> 2 AndAlso _generalTab2.DeceasedFoundation.FoundationType = 2 Then
                    controller.DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.SelectResolutionDeceasedFoundationOnManProcProps, Nothing)
                End If
                ' This is the recovery-mode copy of a DeceasedDebtor procedure. It moves the
                ' procedure through MoveRItoUD instead of the transaction path and always leaves
                ' the method afterwards; setting DialogResult on the modal form closes it on
                ' success.
                If _formMode = 3 AndAlso IsRecoveryMode AndAlso GetProcedureType(_procedureTypeId, Nothing) = DBCommon.ManagerProcedureType.DeceasedDebtor Then
                    Dim newProcedureId As Guid = Guid.Empty
                    Dim moveDao As New MoveRItoUD(DB.g_Connection)
                    Try
                        Dim moveRow As ManagerProcedureRow = BuildMoveProcedureRow()
                        newProcedureId = _manProcId
                        ' Folder-move failures arrive as events while the move runs. The handler
                        ' is removed in Finally, so repeated attempts do not stack handlers on the
                        ' object.
                        AddHandler moveDao.RIFolderMoveFail, AddressOf ShowWarning
                        moveDao.MoveProcedure(newProcedureId, moveRow, Common.g_IsProPlus, WorkspaceState.CurrentUser.Id)
                        Me.DialogResult = System.Windows.Forms.DialogResult.OK
                        SendProcedureStatistic(moveRow.ProcedureId)
                    Catch ex As Exception
                        Alert.Error("Ошибка при попытке перевести процедуру РИ в УД.", ex, Nothing)
                        Me.DialogResult = System.Windows.Forms.DialogResult.None
                    Finally
                        RemoveHandler moveDao.RIFolderMoveFail, AddressOf ShowWarning
                    End Try
                    Exit Sub
                End If
                If _formMode = 3 AndAlso IsRecoveryMode AndAlso GetProcedureType(_procedureTypeId, Nothing) = DBCommon.ManagerProcedureType.DebtRestructuring Then
                    ' The row is filled first so that the folder path is built from the manager,
                    ' debtor and procedure ids the user just entered.
                    FillProcedureRow(procedureRow)
                    Dim managerFolderPath As String = FileStorageBO.GetProcedureFolderPath(procedureRow.manager_id, procedureRow.deptor_id, procedureRow.procedure_id, Nothing)
                    ' The move is refused when the target folder already exists, so existing files
                    ' are not mixed. The form stays open so the user can rename the folder and
                    ' retry.
                    If Directory.Exists(managerFolderPath) Then
                        Dim msg As String = $"Папка с файлами по процедуре РД ""{managerFolderPath}"" уже существует в файловом хранилище, переименуйте папку и повторите перевод процедуры"
                        Alert.Warning(Me, msg)
                        Me.DialogResult = System.Windows.Forms.DialogResult.None
                        Exit Sub
                    End If
                    ManagerProcedureBO.MoveRIToRD(_procedureDataSet, WorkspaceState.CurrentUser, AddressOf ShowMoveFailWarning)
                    Me.DialogResult = System.Windows.Forms.DialogResult.OK
                    SendProcedureStatistic(procedureRow.procedure_id)
                    Exit Sub
                End If
                Dim riToUd As Boolean = False
                Dim formerManagerId As Guid = Guid.Empty
                ' In edit mode this records the previous manager before FillProcedureRow
                ' overwrites the row. The flag is true only when the chosen manager differs, and
                ' MoveProcedureFolders then uses the old id.
                If _formMode = 2 Then
                    riToUd = _generalTab2.Manager.ContactId <> procedureRow.manager_id
                    formerManagerId = procedureRow.manager_id
                End If
                ' A Rosreestr entry typed with an INN but no linked contact is resolved or created
                ' first, so the saved procedure can carry its ContactId.
                If _additionalTab.Rosreestr.ContactId = Guid.Empty AndAlso Not String.IsNullOrEmpty(_additionalTab.Rosreestr.INN) Then
                    ResolveContact(_additionalTab.Rosreestr)
                End If
                ' The create or update runs inside one ReadCommitted transaction. On failure it
                ' rolls back, restores the previous _manProcId and rethrows to the outer Catch,
                ' which shows the error and keeps the form open.
                Dim transaction As IDbTransaction = DB.g_Connection.BeginTransaction(IsolationLevel.ReadCommitted)
                Dim oldProcedureId As Guid = _manProcId
                Try
                    procedureRow = FillProcedureRow(procedureRow)
                    If _formMode = 1 OrElse _formMode = 3 Then
                        ' Create returns the new id. The old id is still in oldProcedureId for the
                        ' copy steps that follow.
                        _manProcId = ManagerProcedureBO.Create(_procedureDataSet, WorkspaceState.CurrentUser, transaction)
                        DataExchangeBO.CreateNew(_manProcId, transaction)
                    Else
                        ManagerProcedureBO.Update(_procedureDataSet, transaction)
                    End If
                    transaction.Commit()
                Catch ex As Exception
                    transaction.Rollback()
                    _manProcId = oldProcedureId
                    Throw
                End Try
                ' Everything from here runs after the commit, and these calls pass Nothing as the
                ' transaction. A failure in them does not undo the saved row.
                If _formMode = 2 Then
                    AppointmentBO.UpdateAppointmentsByManagerProcedure(procedureRow, Nothing)
                End If
                If _formMode = 1 OrElse _formMode = 3 Then
                    Try
                        ' An accounts failure is logged and only shown as a warning, so the rest
                        ' of the save continues.
                        InitializeAccounts(oldProcedureId, _manProcId)
                    Catch ex As Exception
                        _log.Error("Ошибка при создании счетов учета", ex)
                        Alert.Warning(Me, "Ошибка при создании счетов учета")
                    End Try
                End If
                If _formMode = 3 Then
                    ' In copy mode, related data, photos and the records handled by FinanalizBO
                    ' move from the old id to the new one. The photo and FinanalizBO steps run
                    ' only when a procedure type id is set. The previous procedure is then closed
                    ' and its attached files are copied.
                    ManagerProcedureBO.DuplicateRelated(oldProcedureId, _manProcId, procedureRow)
                    If _procedureTypeId <> Guid.Empty Then
                        If _copyPhotos Then
                            PhotoBO.CopyFotosToNewProcFolder(_managerId, _previousProcedureTypeId, _procedureTypeId, _deptorId)
                        End If
                        FinanalizBO.MoveAll(oldProcedureId, _manProcId)
                    End If
                    ManagerProcedureBO.CloseProcedure(_closingProcedureId, _previousProcedureTypeId, _deptorId, True)
                    CopyAttachedFiles(oldProcedureId, _manProcId)
                End If
                Try
                    MoveProcedureFolders(procedureRow, riToUd, formerManagerId)
                Catch ex As Exception
                    _log.Error("Ошибка при создании каталогов в файловом хранилище", ex)
                    Alert.Warning(Me, "Ошибка при создании каталогов в файловом хранилище")
                End Try
                ' AndAlso binds tighter than OrElse. The row is dirty when it has a continuation
                ' date and _continueDate is empty or differs, or when _continueDate is set, the
                ' row has none, and the fee parses to a non-zero Decimal. An empty fee counts as
                ' 0, and a non-numeric fee throws InvalidCastException into the outer Catch.
                If Not procedureRow.IsNull("procedure_continue") AndAlso (_continueDate = Nothing OrElse _continueDate <> procedureRow.procedure_continue) OrElse
                    _continueDate <> Nothing AndAlso procedureRow.IsNull("procedure_continue") AndAlso
                    CType(IIf(Not String.IsNullOrEmpty(_additionalTab.ManagerFee), _additionalTab.ManagerFee, 0), Decimal) <> 0 Then
                    _isDirty = True
                End If
                ' The cleared-fee flag is dropped once the fee really reads as zero. It stays set
                ' only while a cleared fee still shows a non-zero value.
                If _feeCleared AndAlso CType(IIf(Not String.IsNullOrEmpty(_additionalTab.ManagerFee), _additionalTab.ManagerFee, 0), Decimal) = 0 Then
                    _feeCleared = False
                End If
                Dim expiringTeamRows As New List(Of ManagerProcedureTeamDS.ManagerProcedureTeamRow)
                ' Only the continuation-date change test gates this; the fee is not checked here.
                ' It collects active team members whose contract ends at the procedure end, who
                ' create current claims, and whose regularity is non-zero.
                If Not procedureRow.IsNull("procedure_continue") AndAlso (_continueDate = Nothing OrElse _continueDate <> procedureRow.procedure_continue) OrElse _continueDate <> Nothing AndAlso procedureRow.IsNull("procedure_continue") Then
                    Dim teamDataSet As ManagerProcedureTeamDS = ManagerProcedureTeamBO.GetAll(_manProcId, Nothing)
                    For Each teamRow As ManagerProcedureTeamDS.ManagerProcedureTeamRow In teamDataSet.ManagerProcedureTeam
                        If teamRow.is_terminated = False AndAlso FuzzyEventEnumName(teamRow.expiration_type) = FuzzyEventEnumName(FuzzyEventEnum.oEnd) AndAlso teamRow.expiration_desc.Equals("окончание процедуры") AndAlso teamRow.is_create_cur_claim AndAlso teamRow.regularity <> 0 Then
                            expiringTeamRows.Add(teamRow)
                        End If
                    Next
                End If
                Dim canSyncRequirements As Boolean = True
                ' When expiring team rows exist and the procedure is not for a physical person, a
                ' changed continuation date blocks the automatic requirement sync and asks the
                ' user to check requirements. In the ElseIf branch, a new _continueDate on a row
                ' with no continuation date blocks the sync without a message.
                If expiringTeamRows.Count > 0 AndAlso _isDirty AndAlso Not ProcedureForPhysical(procedureRow.procedure_id) Then
                    If Not _continueDate = Nothing Then
                        ' For example, if the row has 10 March and _continueDate is 20 March, the
                        ' date is later and the notice appears. With 5 March the day differs
                        ' within the same month and year, so the notice also appears. With 5
                        ' February neither holds, and the sync stays allowed.
                        If Not procedureRow.Isprocedure_continueNull AndAlso _continueDate > procedureRow.procedure_continue OrElse (Not procedureRow.Isprocedure_continueNull AndAlso (_continueDate.Day <> procedureRow.procedure_continue.Day AndAlso _continueDate.Month = procedureRow.procedure_continue.Month AndAlso _continueDate.Year = procedureRow.procedure_continue.Year) OrElse procedureRow.Isprocedure_continueNull) Then
                            Alert.Info(Me, "Дата продления процедуры изменилась. Проверьте корректность данных в разделе Текущие требования.")
                            canSyncRequirements = False
                        End If
                    End If
                ElseIf Not _continueDate = Nothing AndAlso procedureRow.Isprocedure_continueNull AndAlso Not ProcedureForPhysical(procedureRow.procedure_id) Then
                    canSyncRequirements = False
                End If
                If canSyncRequirements Then
                    ' Requirements sync when the data changed or the fee was cleared. In copy mode
                    ' a non-zero fee also triggers a sync. Procedures for physical persons are
                    ' always skipped.
                    If (_isDirty Or _feeCleared) AndAlso
                        Not ProcedureForPhysical(procedureRow.procedure_id) Then
                        SyncCurrentRequirements(procedureRow)
                    ElseIf _formMode = 3 AndAlso Not ProcedureForPhysical(procedureRow.procedure_id) AndAlso CType(IIf(Not String.IsNullOrEmpty(_additionalTab.ManagerFee), _additionalTab.ManagerFee, 0), Decimal) <> 0 Then
                        SyncCurrentRequirements(procedureRow)
                    End If
                    ' The YesNo prompt is the last AndAlso operand, so the question is asked only
                    ' when the date test passes and expiring team rows exist. The date test passes
                    ' when _continueDate is empty or earlier than the row's date, or when both
                    ' month and year differ.
                    If (_continueDate = Nothing OrElse (Not procedureRow.IsNull("procedure_continue") AndAlso _continueDate < procedureRow.procedure_continue OrElse
                        Not procedureRow.IsNull("procedure_continue") AndAlso Not _continueDate = Nothing AndAlso Not _continueDate.Month = procedureRow.procedure_continue.Month AndAlso Not _continueDate.Year = procedureRow.procedure_continue.Year)) AndAlso
                         expiringTeamRows.Count > 0 AndAlso
                        Alert.YesNo(Me, "Создать записи о вознаграждении привлеченных специалистов в разделе Текущие требования до даты продления процедуры?" & vbCrLf &
                                           "Записи появятся только у тех специалистов, с которыми заключенный договор действует до даты окончания процедуры.") Then
                        For Each teamMember As ManagerProcedureTeamDS.ManagerProcedureTeamRow In expiringTeamRows
                            ' The claim period ends at procedure_finish unless _continueDate is
                            ' set. The start passed is the row's procedure_continue.
                            Dim endDate As Date = procedureRow.procedure_finish
                            If Not _continueDate = Nothing Then
                                endDate = _continueDate
                            End If
                            CreateSpecialistClaims(teamMember, procedureRow.procedure_continue, endDate)
                        Next
                        ' The refresh runs once after all claims are created, not once per member.
                        AMABaseController.Instance.DoCommand("Refresh")
                    End If
                End If
                ' Only edits sync the Efrsb demand and the court name. DirectCast fails with an
                ' exception if the browser's scripting object is another type.
                If _formMode = 2 Then
                    SyncEfrsbDemand(procedureRow, DirectCast(wbPublishInfo.ObjectForScripting, PublishInfoTabExternal))
                    SyncCourtName(procedureRow)
                End If
                ' The saved manager becomes the workspace's current manager before the dialog
                ' closes with OK.
                WorkspaceState.CurrentManagerId = _managerId
                Me.DialogResult = System.Windows.Forms.DialogResult.OK
                HasUnsavedContinuation = False
                If ManagerProcedurePropsRow IsNot Nothing AndAlso Not ManagerProcedurePropsRow.Ismanager_emailNull AndAlso Not String.IsNullOrEmpty(ManagerProcedurePropsRow.manager_email) Then
                    controller.DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.FormManagerProcedurePropsSaveWithProcedureEmail, Nothing)
                End If
                If _formMode = 3 Then
                    SendProcedureStatistic(procedureRow.procedure_id)
                End If
                Me.Close()
            Catch ex As Exception
                Alert.ShowErrorBox(ex, Nothing)
                Me.DialogResult = System.Windows.Forms.DialogResult.None
            Finally
                Me.Cursor = Cursors.Default
            End Try
            Me.Cursor = Cursors.Default
        End Sub

        ''' <summary>
        ''' Nothing happens when there is no publish object or no demand row. The start date prefers
        ''' the start resolution date over procedure_start, and the demand is rewritten only when
        ''' that date differs, with its estimated date recomputed from it.
        ''' </summary>
        Private Shared Sub SyncEfrsbDemand(ByVal procedureRow As ManagerProcedureDS.ManagerProcedureRow, ByVal publishInfo As PublishInfoTabExternal)
            If (Not publishInfo Is Nothing) Then
                Dim demandRow As EfrsbDemandDS.EfrsbDemandRow = publishInfo.GetEfrsbDemandRow()
                If (Not demandRow Is Nothing) Then
                    Dim startDate As Date
                    If (Not procedureRow.Isproc_start_resoluteNull()) Then
                        startDate = procedureRow.proc_start_resolute
                    Else
                        startDate = procedureRow.procedure_start
                    End If
                    If (startDate <> demandRow.date_need_occurrence) Then
                        demandRow.date_need_occurrence = startDate
                        demandRow.date_estimated = DataAboutMessageEfrsbController.GetEstimatedDateForManagerProcedure(startDate)
                        publishInfo.SaveEfrsbDemand()
                    End If
                End If
            End If
        End Sub

        Private Shared Sub SyncCourtName(ByVal procedureRow As ManagerProcedureDS.ManagerProcedureRow)
            ' A status of 0 skips the check. Otherwise the stored finish record is loaded by
            ' manproc_id.
            If procedureRow.procedure_status <> 0 Then
                Dim statusDao As ProcedureStatusDAO = New ProcedureStatusDAO
                Dim model As ManagerProcedureFinishModel = statusDao.GetManagerProcedureFinishById(procedureRow.manproc_id)
                ' Only a finish record with CourtAct.Honor is touched. Its CourtName is replaced
                ' by the last name of the contact in the row's contact_id and saved only when the
                ' two differ.
                If model IsNot Nothing AndAlso model.CourtAct = CourtAct.Honor Then
                    Dim courtContact As ContactDS.ContactRow
                    courtContact = ContactBO.GetById(procedureRow.contact_id, Nothing, Nothing).Contact.FirstOrDefault
                    If courtContact IsNot Nothing AndAlso Not courtContact.lastname.Equals(model.CourtName) Then
                        model.CourtName = courtContact.lastname
                        statusDao.CreateOrUpdateProcedureFinish(model)
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' This is passed to MoveRIToRD as the failure callback. The arguments arrive as target
        ''' then source, but the message names the source folder first; {2} is a line break.
        ''' </summary>
        Private Sub ShowMoveFailWarning(ByVal targetFolder As String, ByVal sourceFolder As String)
            Dim message = String.Format("Произошла ошибка при переносе файлов по процедуре из папки{2}""{0}""{2}в папку{2}""{1}"".{2}{2}Скопируйте файлы вручную.", sourceFolder, targetFolder, vbCrLf)
            Alert.Warning(Me, message)
        End Sub

        ''' <summary>
        ''' This handles MoveRItoUD's RIFolderMoveFail event and shows its message as-is.
        ''' </summary>
        Private Sub ShowWarning(ByVal message As String)
            Alert.Warning(Me, message)
        End Sub

        Private Sub ResolveContact(ByVal contact As ManProcContact)
            ' The search uses title and INN. The first returned row whose last name equals the
            ' title exactly is reused, and its id is written back into the contact object.
            Dim contacts As ContactDS = ContactBO.ExistsByNameINN(contact.Title, contact.INN, Guid.Empty)
            For Each existingRow As ContactDS.ContactRow In contacts.Contact
                If existingRow.lastname = contact.Title Then
                    contact.ContactId = existingRow.contact_id
                    Exit Sub
                End If
            Next

            ' With no exact match, a new contact of type Bank is added to the same returned
            ' dataset. The correspondent account goes into middlename, and the one address is
            ' parsed into both address sets.
            Dim newRow As ContactDS.ContactRow = contacts.Contact.NewContactRow
            newRow.contact_id = Guid.NewGuid
            newRow.type_id = GetGuid(DBCommon.ContactType.Bank)
            newRow.bank_bik = contact.BIK
            newRow.lastname = contact.Title
            newRow.middlename = contact.Korrschet
            newRow.phone = contact.Phone
            newRow.inn = contact.INN
            newRow.kpp = contact.KPP
            newRow.ogrn = contact.OGRN
            newRow.director = contact.Director
            newRow.post_index = Parser.GetPostIndex(contact.Address)
            newRow.region1 = Parser.GetRegion(contact.Address)
            newRow.city = Parser.GetCity(contact.Address)
            newRow.a_address = Parser.GetAddress(contact.Address)
            newRow.post_index2 = Parser.GetPostIndex(contact.Address)
            newRow.region2 = Parser.GetRegion(contact.Address)
            newRow.city2 = Parser.GetCity(contact.Address)
            newRow.a_address2 = Parser.GetAddress(contact.Address)
            contacts.Contact.AddContactRow(newRow)
            ' The id returned by Create is written back, so the caller's Rosreestr entry now
            ' points at the stored contact.
            contact.ContactId = ContactBO.Create(contacts, Nothing)
        End Sub

        Private Sub CopyAttachedFiles(ByVal sourceProcedureId As Guid, ByVal targetProcedureId As Guid)
            ' Both paths point to the "Приложенные файлы" subfolder under each procedure's storage
            ' folder.
            Dim sourceFolder = Path.Combine(FileStorageBO.GetProcedureFolderPath(sourceProcedureId), "Приложенные файлы")
            Dim targetFolder As String = Path.Combine(FileStorageBO.GetProcedureFolderPath(targetProcedureId), "Приложенные файлы")
            Dim sourceDir As DirectoryInfo = New DirectoryInfo(sourceFolder)
            Dim targetDir As DirectoryInfo = New DirectoryInfo(targetFolder)
            ' The target folder is always created, even when the source has no files; Create does
            ' nothing if it already exists.
            targetDir.Create()

            ' Only files directly in the source folder are copied, and existing target files are
            ' overwritten. Subfolders are not walked, and each target path is made by replacing
            ' the source folder text inside the file's full name.
            If sourceDir.Exists AndAlso sourceDir.GetFiles.Count > 0 Then
                For Each fileCurrent As FileInfo In sourceDir.GetFiles
                    fileCurrent.CopyTo(fileCurrent.FullName.Replace(sourceFolder, targetFolder), True)
                Next
            End If
        End Sub

        ''' <summary>
        ''' This detaches the measure list's handlers, both the named ones and any others through
        ''' RemoveAllHandlers, and then the subsidiary tab's handlers.
        ''' </summary>
        Private Sub UnsubscribeMeasureEvents()
            RemoveHandler _measureList.NewMeasureEvent, AddressOf AddMeasure
            RemoveHandler _measureList.EditMeasureEvent, AddressOf EditMeasure
            RemoveHandler _measureList.DeleteMeasureEvent, AddressOf DeleteMeasure
            ' Clone was wired to EditMeasure, so it is detached with the same handler.
            RemoveHandler _measureList.CloneMeasureEvent, AddressOf EditMeasure
            RemoveHandler _measureList.OpenMailOutPropsEvent, AddressOf OpenMeasureDialog
            RemoveHandler _measureList.OpenNewMailInFormEvent, AddressOf AddDefaultMeasure
            RemoveHandler _measureList.OpenMailInPropsEvent, AddressOf EditMeasureById
            _measureList.RemoveAllHandlers()

            ' Errors while detaching subsidiary tab handlers are swallowed, so cleanup continues
            ' even if that tab is unusable.
            Try
                RemoveHandler _subsidiaryTab2.ContentUpdated, AddressOf LoadSubsidiary
                RemoveHandler _subsidiaryTab2.SubsidiaryFormOpenning, AddressOf FormatDeclarationDate
            Catch ex As Exception
                'do nothing
            End Try
        End Sub
    End Class
End Namespace
