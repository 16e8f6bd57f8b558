' Saves the manager-procedure properties form and handles every save path. SaveClick checks
' permission in enterprise mode, reads and validates the tabs, and sends usage statistics. A
' transfer to a deceased-debtor or debt-restructuring type goes to a dedicated mover and returns
' early. Any other save creates or updates the procedure row inside a transaction, then handles
' accounts, transfer copies, folders, current requirements, team claims and EFRSB dates. The steps
' share _managerProcedureData's first row, _procedureState and _manProcId. DialogResult None keeps
' the dialog open after a failure, and OK marks a completed save.
#Region "Imports"
Imports GARTARO.Domain
Imports GARTARO.EFRSB.DB.Datasets
Imports GARTARO.MoveProcedure.RItoUD.BO
Imports GARTARO.Subsidiary
Imports GARTARO.UserPermission
Imports Interop.Datamart
Imports DMStatisticSections = Interop.Datamart.DMStatisticSections
Imports log4net
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Data.BO.FA
Imports OBVEVO.Data.DBCommon
Imports OBVEVO.FM
Imports OBVEVO.ManagerProcedureSerialization
Imports OBVEVO.UIBase
Imports System.Guid
Imports System.IO
#End Region

Namespace ManagerProcedureForms
Partial Public Class ManagerProcedureForm
    Inherits System.Windows.Forms.Form

#Region "Fields"


#End Region

#Region "Страницы"

    ''' <summary>
    ''' Each failure path sets DialogResult to None so the dialog stays open. Only completed saves
    ''' or moves set DialogResult to OK.
    ''' </summary>
    Private Sub SaveClick(sender As Object, e As EventArgs)

        ' The permission check runs only in enterprise mode. An exception during the check is
        ' handled like a refusal: the user gets a message and the method returns.
        If OBVEVO.Common.Common.g_IsEnterprise Then
            Try
                Dim accessLevel = PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroup, GARTARO.Common.CS.AppCommands.ManagerProcedure.Update)
                If Not accessLevel Then
                    Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
                    DialogResult = DialogResult.None
                    Return
                End If
            Catch ex As Exception
                _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
                Alert.Error("Ошибка при проверке уровня доступа.", ex)
                DialogResult = DialogResult.None
                Return
            End Try
        End If

        ' The Finally block restores the cursor, so every early Return below, including a failed
        ' validation, resets it.
        Me.Cursor = Cursors.WaitCursor
        Try

            ' The dataset holds a single procedure row. FillManagerProcedureRow later copies the
            ' form values into this row.
            Dim row As ManagerProcedureDS.ManagerProcedureRow = _managerProcedureData.ManagerProcedure(0)

            ' The tabs must be read before validation so that ValidateAllTabs sees the user's
            ' edits. An invalid form returns without touching DialogResult.
            ReadTabContents()
            Dim isValid As Boolean = ValidateAllTabs()
            If Not isValid Then Return


            'Отрпавка статистики в дм
            Dim stats As MainController = DirectCast(AMABaseController.Instance, MainController)
            ' These statistics calls only report usage and do not affect what is saved.
            If (Not SkipIoStatistics AndAlso _generalTab.Manager.IsIOManager) Then
                stats.DoSendStatisticToDatamart(DMStatisticSections.SetCheckboxIOAU, Nothing)
            End If
            ' Each foundation statistic is sent only when the row's stored value is not 2 and the
            ' tab now selects Resolution. The row is read here, before FillManagerProcedureRow
            ' runs.
            If (_managerProcedureData.ManagerProcedure(0).beginFoundation <> 2) AndAlso (_generalTab.BeginFoundation.FoundationType = OBVEVO.Domain.ManagerProcedure.DocumentOnInproductionProcedure.Resolution) Then
                stats.DoSendStatisticToDatamart(DMStatisticSections.SelectResolutionBeginFoundationOnManProcProps, Nothing)
            End If
            If (_managerProcedureData.ManagerProcedure(0).appointFoundation <> 2) AndAlso (_generalTab.ManagerAssingFoundation.FoundationType = OBVEVO.Domain.ManagerProcedure.DocumentOnInproductionProcedure.Resolution) Then
                stats.DoSendStatisticToDatamart(DMStatisticSections.SelectResolutionAppointFoundationOnManProcProps, Nothing)
            End If
            If (_managerProcedureData.ManagerProcedure(0).deceased_foundation <> 2) AndAlso (_generalTab.DeceasedFoundation.FoundationType = OBVEVO.Domain.ManagerProcedure.DocumentOnInproductionProcedure.Resolution) Then
                stats.DoSendStatisticToDatamart(DMStatisticSections.SelectResolutionDeceasedFoundationOnManProcProps, Nothing)
            End If

            ' A transfer (state 3) to the deceased-debtor type is handled entirely by MoveRItoUD.
            ' The rest of the method is skipped in both the success and failure cases.
            If _procedureState = 3 AndAlso CanMove AndAlso GetProcedureType(_newProcedureTypeId) = ManagerProcedureType.DeceasedDebtor Then
                Dim moveProcedureId As Guid = Guid.Empty

                Dim mover As New MoveRItoUD(DB.g_Connection)


                Try
                    Dim pr As GARTARO.MoveProcedure.RItoUD.Models.ManagerProcedureRow = GetMoveProcedureRow()

                    moveProcedureId = _manProcId

                    ' The folder-move warning handler is attached only for this move. The Finally
                    ' block removes it, so repeated saves do not stack handlers.
                    AddHandler mover.RIFolderMoveFail, AddressOf ShowWarning

                    ' On success the statistic uses pr.ProcedureId from the move row rather than
                    ' _manProcId.
                    mover.MoveProcedure(moveProcedureId, pr, OBVEVO.Common.Common.g_IsEnterprise, WorkspaceState.CurrentUser.Id)
                    DialogResult = DialogResult.OK
                    SendUserProcedureStatistic(pr.ProcedureId)
                    Return

                Catch ex As Exception
                    ' Any failure during the move shows the error and keeps the form open with
                    ' DialogResult None.
                    Alert.Error("Ошибка при попытке перевести процедуру РИ в УД.", ex)
                    DialogResult = DialogResult.None
                    Return
                Finally
                    RemoveHandler mover.RIFolderMoveFail, AddressOf ShowWarning
                End Try
            ElseIf _procedureState = 3 AndAlso CanMove AndAlso GetProcedureType(_newProcedureTypeId) = ManagerProcedureType.DebtRestructuring Then

                ' The row is filled first so that manager_id, deptor_id and procedure_id reflect
                ' the form before the target folder path is built.
                FillManagerProcedureRow(row)

                Dim dir = FileStorageBO.GetProcedureFolderPath(row.manager_id, row.deptor_id, row.procedure_id)

                ' An existing folder for the new procedure blocks the transfer, and the user is
                ' asked to rename it first.
                If Directory.Exists(dir) Then

                    Dim message As String = $"Папка с файлами по процедуре РД ""{dir}"" уже существует в файловом хранилище, переименуйте папку и повторите перевод процедуры"
                    Alert.Warning(Me, message)


                    DialogResult = DialogResult.None
                    Return
                End If


                ' MoveRIToRD receives the whole dataset, plus ShowFileMoveError as a callback for
                ' file-move failures.
                ManagerProcedureBO.MoveRIToRD(_managerProcedureData, WorkspaceState.CurrentUser, AddressOf ShowFileMoveError)

                DialogResult = DialogResult.OK

                SendUserProcedureStatistic(row.procedure_id)

                Return
            End If

            Dim managerChanged As Boolean = False
            Dim oldManagerId As Guid = Guid.Empty
            If _procedureState = 2 Then
                ' Смена управляющего
                managerChanged = (_generalTab.Manager.ContactId <> row.manager_id)
                oldManagerId = row.manager_id
            End If

            ' A Rosreestr contact with no id but with an INN is resolved or created before the row
            ' is filled, so its ContactId is known by then.
            If _additionalTab.Rosreestr.ContactId = Guid.Empty Then
                If Not String.IsNullOrEmpty(_additionalTab.Rosreestr.INN) Then
                    EnsureContact(_additionalTab.Rosreestr)
                End If
            End If

            Dim transaction As IDbTransaction = DB.g_Connection.BeginTransaction(IsolationLevel.ReadCommitted)

            row = FillManagerProcedureRow(row)

            ' oldProcedureId has two uses. It restores _manProcId if creation fails, and during a
            ' transfer it identifies the source procedure for the duplication and copy steps
            ' below.
            Dim oldProcedureId As Guid = _manProcId
            If _procedureState = 1 OrElse _procedureState = 3 Then
                ' создание процедуры
                Try
                    ' Create and DataExchangeBO.CreateNew share the transaction, so they commit or
                    ' roll back together. The rethrow reaches the outer handler, which shows an
                    ' error box.
                    _manProcId = ManagerProcedureBO.Create(_managerProcedureData, WorkspaceState.CurrentUser, transaction)

                    DataExchangeBO.CreateNew(_manProcId, transaction)

                    transaction.Commit()
                Catch
                    transaction.Rollback()
                    _manProcId = oldProcedureId
                    Throw
                Finally
                    transaction.Dispose()
                End Try
            Else
                ' редактирование процедуры
                ManagerProcedureBO.Update(_managerProcedureData, transaction)
                ' This call gets only the row, not the transaction.
                AppointmentBO.UpdateAppointmentsByManagerProcedure(row)
            End If


            ' Account creation runs only for new or transferred procedures. A failure there is
            ' logged and shown as a warning, and the save continues.
            If _procedureState = 1 OrElse _procedureState = 3 Then

                Try
                    EnsureAccounts(oldProcedureId, _manProcId)
                Catch ex As Exception
                    _log.Error("Ошибка при создании счетов учета", ex)
                    Alert.Warning(Me, "Ошибка при создании счетов учета")
                End Try


            End If


            ' при переводе
            If _procedureState = 3 Then

                ' These steps run after creation, so _manProcId already holds the new id. Related
                ' data, photos, financial analysis and attachments are copied from oldProcedureId,
                ' and the original procedure is closed.
                ManagerProcedureBO.DuplicateRelated(oldProcedureId, _manProcId, row)

                ' Empty here is Guid.Empty through the System.Guid import, so photos and financial
                ' analysis move only when a new type id was chosen.
                If _newProcedureTypeId <> Empty Then
                    If CopyPhotos Then PhotoBO.CopyFotosToNewProcFolder(_managerId, OriginalDeptorId, _newProcedureTypeId, _deptorId)
                    FinanalizBO.MoveAll(oldProcedureId, _manProcId) ' перенос ФА в новую процедуру
                End If
                ManagerProcedureBO.CloseProcedure(OriginalManagerId, OriginalDeptorId, _deptorId, True)

                CopyAttachments(oldProcedureId, _manProcId)

            End If

            Try
                ' A folder-preparation failure is logged and shown as a warning, and it does not
                ' abort the save.
                PrepareProcedureFolders(row, managerChanged, oldManagerId)
            Catch ex As Exception
                _log.Error("Ошибка при создании каталогов в файловом хранилище", ex)
                Alert.Warning(Me, "Ошибка при создании каталогов в файловом хранилище")
            End Try

            ' AndAlso binds tighter than OrElse, so the flag is set in two cases. First: the row
            ' has a continuation date and ContinueDate is either unset (MinValue) or different.
            ' Second: ContinueDate is set, the row has no date, and the fee is non-zero. This line
            ' only ever sets ContinuationChanged, never clears it.
            If (Not row.IsNull("procedure_continue")) AndAlso ((ContinueDate = DateTime.MinValue OrElse ContinueDate <> row.procedure_continue)) OrElse
            (Not ContinueDate = DateTime.MinValue) AndAlso row.IsNull("procedure_continue") AndAlso CType(IIf(Not String.IsNullOrEmpty(_additionalTab.ManagerFee), _additionalTab.ManagerFee, 0), Decimal) <> 0 Then 'вознаграждение
                ContinuationChanged = True
            End If

            ' вознграждение за процедуру (кфу) заплатили
            If HasFee AndAlso CType(IIf(Not String.IsNullOrEmpty(_additionalTab.ManagerFee), _additionalTab.ManagerFee, 0), Decimal) = 0 Then
                ' платить больше не нужно
                HasFee = False
            End If

            Dim list = New List(Of ManagerProcedureTeamDS.ManagerProcedureTeamRow)

            If (Not row.IsNull("procedure_continue")) AndAlso ((ContinueDate = DateTime.MinValue OrElse ContinueDate <> row.procedure_continue)) OrElse
                (Not ContinueDate = DateTime.MinValue) AndAlso row.IsNull("procedure_continue") Then

                Dim tbl = ManagerProcedureTeamBO.GetAll(_manProcId)

                For Each r In tbl.ManagerProcedureTeam

                    If r.is_terminated Then Continue For


                    ' Expiration types are compared by enum name, so the stored expiration_type
                    ' must resolve to the same name as ManagerProcedure.
                    If (FuzzyEventEnumName(r.expiration_type) = FuzzyEventEnumName(FuzzyEventEnum.ManagerProcedure)) Then

                        If r.expiration_desc.Equals("окончание процедуры") AndAlso r.is_create_cur_claim AndAlso r.regularity <> 0 Then
                            list.Add(r)
                        End If
                    End If
                Next
            End If

            Dim continueProccedure As Boolean = True    ' необходимо ли продолжать
            ' Clearing continueProccedure skips both requirement creation and team claims.
            ' Example: stored date 10 March and form date 25 March of the same year means the
            ' later-date test is true, so the info message appears and the step is skipped. If the
            ' stored date is missing and the form date is set, the step is skipped silently by the
            ' ElseIf.
            If (list.Count > 0) AndAlso ContinuationChanged AndAlso Not ProcedureForPhysical(row.procedure_id) Then
                If Not ContinueDate = DateTime.MinValue Then
                    If (Not row.Isprocedure_continueNull() AndAlso ContinueDate > row.procedure_continue) OrElse (Not row.Isprocedure_continueNull() AndAlso ((ContinueDate.Day <> row.procedure_continue.Day) AndAlso (ContinueDate.Month = row.procedure_continue.Month AndAlso ContinueDate.Year = row.procedure_continue.Year))) OrElse row.Isprocedure_continueNull() Then
                        Alert.Info(Me, "Дата продления процедуры изменилась. Проверьте корректность данных в разделе Текущие требования.")
                        continueProccedure = False
                    End If
                End If
            ElseIf Not ContinueDate = DateTime.MinValue AndAlso row.Isprocedure_continueNull() AndAlso Not ProcedureForPhysical(row.procedure_id) Then
                continueProccedure = False
            End If


            If continueProccedure Then
                ' Requirements are created when the continuation changed or a fee is still
                ' pending. A transfer also creates them whenever the fee is non-zero.
                If (ContinuationChanged Or HasFee) AndAlso Not ProcedureForPhysical(row.procedure_id) Then 'вознаграждение
                    CreateCurrentRequirements(row)
                ElseIf _procedureState = 3 AndAlso Not ProcedureForPhysical(row.procedure_id) AndAlso CType(IIf(Not String.IsNullOrEmpty(_additionalTab.ManagerFee), _additionalTab.ManagerFee, 0), Decimal) <> 0 Then
                    CreateCurrentRequirements(row)
                End If


                ' The team-claims prompt appears in three cases: the form date is unset, it is
                ' earlier than the stored date, or both its month and year differ. Example: stored
                ' 15 June 2023 and form 20 July 2024 prompts. Stored 15 June 2023 and form 20 July
                ' 2023 does not prompt, because it is later and in the same year.
                If ContinueDate = DateTime.MinValue OrElse
                    (
                        (Not row.IsNull("procedure_continue") AndAlso ContinueDate < row.procedure_continue) OrElse
                        (Not row.IsNull("procedure_continue") AndAlso Not ContinueDate = DateTime.MinValue AndAlso (ContinueDate.Month <> row.procedure_continue.Month) AndAlso ContinueDate.Year <> row.procedure_continue.Year)
                    ) Then
                    If (list.Count > 0) AndAlso Alert.YesNo(Me, "Создать записи о вознаграждении привлеченных специалистов в разделе Текущие требования до даты продления процедуры?" & vbNewLine & "Записи появятся только у тех специалистов, с которыми заключенный договор действует до даты окончания процедуры.") Then

                        For Each itm In list
                            ' Each claim ends at procedure_finish unless a continuation date was
                            ' entered. Each claim starts at the row's procedure_continue.
                            Dim tempDate As Date = row.procedure_finish
                            If Not ContinueDate = DateTime.MinValue Then
                                tempDate = ContinueDate
                            End If

                            CreateTeamClaims(itm, row.procedure_continue, tempDate)

                        Next
                        ' The refresh makes the newly created claims visible.
                        AMABaseController.Instance.DoCommand("Refresh")

                    End If
                End If

            End If

            ' Отправка данных в ЕФРСБ
            If _procedureState = 2 Then
                ' EFRSB dates are updated only when editing (state 2). The publish tab's scripting
                ' object supplies the demand row.
                UpdateEfrsbDates(row, DirectCast(wbPublishInfo.ObjectForScripting, PublishInfoTabExternal))
            End If

            ' The current manager is updated and DialogResult is set to OK before Close, so the
            ' caller sees a successful save.
            WorkspaceState.CurrentManagerId = _managerId
            DialogResult = DialogResult.OK

            ' Отправка статистики в дм
            ContinueDatesChanged = False

            If Not (ManagerProcedurePropsRow Is Nothing) Then
                If Not ManagerProcedurePropsRow.Ismanager_emailNull() AndAlso Not String.IsNullOrEmpty(ManagerProcedurePropsRow.manager_email) Then
                    stats.DoSendStatisticToDatamart(DMStatisticSections.FormManagerProcedurePropsSaveWithProcedureEmail, Nothing)
                End If
            End If

            If _procedureState = 3 Then
                SendUserProcedureStatistic(row.procedure_id)
            End If

            Close()

        Catch ex As Exception
            ' Any unhandled exception from the save shows an error box and keeps the form open.
            Alert.ShowErrorBox(ex)
            DialogResult = DialogResult.None
        Finally
            Me.Cursor = Cursors.Default
        End Try

        Me.Cursor = Cursors.Default
    End Sub

#End Region

#Region "Инициализация"

    ''' <summary>
    ''' Returns without changes when the tab or its demand row is missing. The start date prefers
    ''' proc_start_resolute and falls back to procedure_start. The demand's estimated date is
    ''' recomputed and saved only when the start date actually changed.
    ''' </summary>
    Private Shared Sub UpdateEfrsbDates(procedureRow As ManagerProcedureDS.ManagerProcedureRow, publishInfo As PublishInfoTabExternal)
        If publishInfo Is Nothing Then
            Return
        End If

        Dim demandRow As EfrsbDemandDS.EfrsbDemandRow = publishInfo.GetEfrsbDemandRow()
        If demandRow Is Nothing Then
            Return
        End If

        Dim startDate As Date
        If Not procedureRow.Isproc_start_resoluteNull Then
            startDate = procedureRow.proc_start_resolute
        Else
            startDate = procedureRow.procedure_start
        End If

        If (startDate <> demandRow.date_need_occurrence) Then
            demandRow.date_need_occurrence = startDate
            demandRow.date_estimated = GARTARO.AutomationEFRSB.Controllers.DataAboutMessageEfrsbController.GetEstimatedDateForManagerProcedure(startDate)
            publishInfo.SaveEfrsbDemand()
        End If

    End Sub

    ''' <summary>
    ''' The format places sourceFolder at {0}, targetFolder at {1} and a line break at {2}, while
    ''' the parameters arrive in target-then-source order.
    ''' </summary>
    Private Sub ShowFileMoveError(targetFolder As String, sourceFolder As String)
        Dim message As String = String.Format("Произошла ошибка при переносе файлов по процедуре из папки{2}""{0}""{2}в папку{2}""{1}"".{2}{2}Скопируйте файлы вручную.", sourceFolder, targetFolder, vbNewLine)
        Alert.Warning(Me, message)
    End Sub



    ''' <summary>
    ''' Looks up contacts by name and INN. The first one whose lastname equals Title exactly
    ''' supplies the id. Otherwise a new bank contact is built: Korrschet goes into middlename, and
    ''' the parsed address fills both address field sets. The id returned by ContactBO.Create is
    ''' written back into the passed contact.
    ''' </summary>
    Private Sub EnsureContact(contact As ManProcContact)
        ' Ищем контакт, в который будем объединять
        Dim contacts As ContactDS = ContactBO.ExistsByNameINN(contact.Title, contact.INN, Empty)

        For Each existing As ContactDS.ContactRow In contacts.Contact
            If (existing.lastname = contact.Title) Then
                contact.ContactId = existing.contact_id
                Return
            End If
        Next

        ' Если контакт не найден, то добавляем его в базу данных
        Dim newContact As ContactDS.ContactRow = contacts.Contact.NewContactRow()
        newContact.contact_id = Guid.NewGuid()
        newContact.type_id = GetGuid(ContactType.Bank)
        newContact.bank_bik = contact.BIK
        newContact.lastname = contact.Title
        newContact.middlename = contact.Korrschet
        newContact.phone = contact.Phone
        newContact.inn = contact.INN
        newContact.kpp = contact.KPP
        newContact.ogrn = contact.OGRN
        newContact.director = contact.Director
        newContact.post_index = Parser.GetPostIndex(contact.Address)
        newContact.region1 = Parser.GetRegion(contact.Address)
        newContact.city = Parser.GetCity(contact.Address)
        newContact.a_address = Parser.GetAddress(contact.Address)
        newContact.post_index2 = Parser.GetPostIndex(contact.Address)
        newContact.region2 = Parser.GetRegion(contact.Address)
        newContact.city2 = Parser.GetCity(contact.Address)
        newContact.a_address2 = Parser.GetAddress(contact.Address)
        contacts.Contact.AddContactRow(newContact)
        contact.ContactId = ContactBO.Create(contacts)
    End Sub

    ''' <summary>
    ''' Копирование файлов из папки "Приложенные файлы" процедуры-предка в папку "Приложенные файлы" новой процедуры
    ''' </summary>
    Private Sub CopyAttachments(sourceProcedureId As Guid, targetProcedureId As Guid)
        ' The target folder is always created, even when the source has no files. Only top-level
        ' files are copied, with overwrite. Example: sourcePath\a.pdf becomes targetPath\a.pdf
        ' after the path prefix is swapped.
        Dim sourcePath As String = IO.Path.Combine(FileStorageBO.GetProcedureFolderPath(sourceProcedureId), "Приложенные файлы")
        Dim targetPath As String = IO.Path.Combine(FileStorageBO.GetProcedureFolderPath(targetProcedureId), "Приложенные файлы")
        Dim sourceDir As DirectoryInfo = New DirectoryInfo(sourcePath)
        Dim targetDir As DirectoryInfo = New DirectoryInfo(targetPath)
        targetDir.Create()

        If sourceDir.Exists AndAlso sourceDir.GetFiles.Count > 0 Then
            For Each file As FileInfo In sourceDir.GetFiles
                file.CopyTo(file.FullName.Replace(sourcePath, targetPath), True)
            Next
        End If

    End Sub


    ''' <summary>
    ''' Detaches the measure-list handlers individually and then clears the rest with
    ''' RemoveAllHandlers. Any exception while removing the subsidiary tab handlers is ignored.
    ''' </summary>
    Private Sub UnsubscribeEvents()
        RemoveHandler Me._measureList.NewMeasureEvent, AddressOf AddMeasure
        RemoveHandler Me._measureList.EditMeasureEvent, AddressOf EditMeasure
        RemoveHandler Me._measureList.DeleteMeasureEvent, AddressOf DeleteMeasure
        RemoveHandler Me._measureList.CloneMeasureEvent, AddressOf EditMeasure
        RemoveHandler Me._measureList.OpenMailOutPropsEvent, AddressOf OpenMeasureDialog
        RemoveHandler Me._measureList.OpenNewMailInFormEvent, AddressOf AddDefaultMeasure
        RemoveHandler Me._measureList.OpenMailInPropsEvent, AddressOf EditMeasureById
        Me._measureList.RemoveAllHandlers()
        Try
            RemoveHandler Me.SubsidiaryTabPage.ContentUpdated, AddressOf LoadSubsidiary
            RemoveHandler Me.SubsidiaryTabPage.SubsidiaryFormOpenning, AddressOf ShowDeclarationDate
        Catch ex As Exception
        End Try

    End Sub

#End Region


End Class
End Namespace
