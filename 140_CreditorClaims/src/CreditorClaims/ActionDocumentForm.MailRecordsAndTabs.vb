' Handles the action form's work of creating outgoing-mail registry records and generating
' documents, and keeps the done/deadline controls and tabs in sync. The open button runs
' OnProcedureDialogShown, which may first ask for a court session date. For a plain document it
' goes to GenerateDocument, which restores parameters from the cache, lets FillProcedureProperty
' write a new outgoing mail number into them, generates, copies and opens the file, then restores
' the cache again. For other items it sends statistics, shows warnings and dispatches calendar or
' report generation. The done checkbox, its clone and the done-date box update one another through
' their change handlers.
Imports System.ComponentModel
Imports GARTARO.Common.CS
Imports GARTARO.Data.CS.CustomMessageBox
Imports GARTARO.Data.CS.CustomMessageBox.Forms
Imports GARTARO.Data.CS.DAO
Imports GARTARO.Domain
Imports GARTARO.UserPermission
Imports Docum.Controllers
Imports Interop.Datamart
Imports DMStatisticSections = Interop.Datamart.DMStatisticSections
Imports log4net
Imports OBVEVO.Analytics
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Domain
Imports OBVEVO.FM
Imports OBVEVO.Reports
Imports OBVEVO.UI
Imports OBVEVO.UIBase

Namespace CreditorClaims
Partial Public Class ActionDocumentForm
    Inherits Form

    ''' <summary>
    ''' Passed on to generation logging and to RegistryParamsForm.
    ''' </summary>
    Private _projectGroupId As Guid

#Region "LinkTexts"
    ''' <summary>
    ''' Builds one outgoing mail row, stores it through MailOutBO.Create and returns its id and
    ''' number. With showMailOutForm the user must confirm in MailOutForm: OK returns the number
    ''' typed in the form, while cancel deletes the stored record and returns Nothing. Without the
    ''' form, the creation log is written and the generated number is returned. The creation log is
    ''' written only on the path without the form.
    ''' </summary>
    Private Function CreateMailOutRecord(ByVal templateId As Guid, _
                                 ByVal documentName As String, Optional ByVal sendDate As Date = Nothing, Optional ByVal showMailOutForm As Boolean = False) As MailOutResult

        'Название и номер нового письма генерируется автоматически
        Dim availableMailOutTable As New MailOutDS()
        Dim availableMailOutRow As MailOutDS.MailOutRow = MailOutBO.NewMailOutRow(availableMailOutTable)

        ' The number is reserved before the row is saved, so it is the one returned when no form
        ' is shown.
        Dim mailNumber As String = MailOutBO.GetNextMailNumber(_managerProcedureId, Nothing)

        availableMailOutRow.manproc_id = _managerProcedureId
        availableMailOutRow.is_list = False
        availableMailOutRow.document_name = documentName
        ' An omitted sendDate arrives as Date's default value, so the current date and time are
        ' used. A given date keeps only its date part, e.g. 05.03 15:40 is stored as 05.03 00:00.
        availableMailOutRow.send_date = If(sendDate = Nothing, Date.Now, sendDate.Date)
        availableMailOutRow.mail_number = mailNumber

        availableMailOutRow.Setoriginal_document_idNull()

        availableMailOutRow.sender = String.Empty
        availableMailOutRow.sender_address = String.Empty
        availableMailOutRow.include_report = False

        availableMailOutRow.type_request = CStr(MailOutDAO.TypeDocument.Неопределено)

        ' Only these template GUIDs set a specific request type. Any other id keeps the undefined
        ' type set above.
        Select Case templateId
            Case DBCommon.GetGuid(DBCommon.TplDocumentID.TplFAU_Jkh), DBCommon.GetGuid(DBCommon.TplDocumentID.TplGAU_Jkh)
                DBCommon.SetDbValue(availableMailOutRow, "type_request", CInt(MailOutDAO.TypeDocument.Заявление_ходатайство), DBCommon.DBTypeEnum.Integer)
            Case DBCommon.GetGuid(DBCommon.TplDocumentID.TplTextZPDJkh)
                DBCommon.SetDbValue(availableMailOutRow, "type_request", CInt(MailOutDAO.TypeDocument.Жалоба), DBCommon.DBTypeEnum.Integer)
            Case DBCommon.GetGuid(DBCommon.TplDocumentID.tplAdminLawsuit_Jkh)
                DBCommon.SetDbValue(availableMailOutRow, "type_request", CInt(MailOutDAO.TypeDocument.Административный_иск), DBCommon.DBTypeEnum.Integer)
        End Select

        ' Runs after the template match, so a document name starting with this word, in any letter
        ' case, overrides the type chosen by template.
        Dim regex As New System.Text.RegularExpressions.Regex("^ходатайство", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
        If regex.IsMatch(availableMailOutRow.document_name) Then
            availableMailOutRow.type_request = CInt(MailOutDAO.TypeDocument.Ходатайство).ToString
        End If

        ' Runs after both type rules, so it sees the final type_request.
        ApplyRequestDefaults(availableMailOutRow, templateId)

        availableMailOutTable.MailOut.AddMailOutRow(availableMailOutRow)

        Dim availableMailOutId As Guid = MailOutBO.Create(availableMailOutTable)

        If showMailOutForm Then
            Using availableMailOutForm As New MailRegistryForms.MailOutForm(_managerProcedureId, availableMailOutId, Guid.Empty, Nothing, False, True, Nothing, 0)
            If availableMailOutForm.ShowDialog(Me) = DialogResult.OK Then
                ' The id comes from the row that was added to the table. The number comes from the
                ' form's text box, so any edit made there is returned.
                CreateMailOutRecord = New MailOutResult(availableMailOutRow.mail_id, availableMailOutForm.txtMailNumber.Text)
            Else
                MailOutBO.Delete(availableMailOutId)
                CreateMailOutRecord = Nothing
            End If
            End Using
        Else
            WriteCreationLog(availableMailOutRow)
            CreateMailOutRecord = New MailOutResult(availableMailOutRow.mail_id, mailNumber)
        End If

    End Function

    ''' <summary>
    ''' Acts only when the mail-out box is ticked and the grid has no mail-out row yet, so each
    ''' generation creates at most one registry record here.
    ''' </summary>
    Private Sub FillProcedureProperty(Optional ByVal selectedDoc As DocumentDS.DocumentRow = Nothing)


        If cbMailOut.Checked AndAlso Not HasMailOutRowInGrid() Then

            Dim result As MailOutResult = CreateRegistryEntry()

            ' The number is accepted only when it is non-empty, differs from the underscore
            ' placeholder literal, and comes with a non-empty id. Otherwise the generator
            ' parameters are left untouched.
            If result IsNot Nothing AndAlso Not String.IsNullOrEmpty(result.MailNumber) AndAlso result.MailNumber <> "________________" AndAlso result.MailOutId <> Guid.Empty Then

                ' Looks for the first generator parameter bound to the outgoing-number embedded
                ' field. If none exists the number is not written anywhere.
                Dim paramRedactor = (From Prop As InternalDS.PropsRow In DirectCast(_generator.Params, InternalDS.PropsDataTable).Rows _
                                    Where Prop.dataname = Templates.EmbeddedFields.ОАУ_НомерИсходящего).FirstOrDefault

                If paramRedactor IsNot Nothing Then
                    paramRedactor.value = result.MailNumber
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns Nothing on missing permission, a declined prompt, no selected document, failed
    ''' validation, or a mail type other than MailOut. Only the MailOut case creates a record.
    ''' </summary>
    Private Function CreateRegistryEntry() As MailOutResult
        CreateRegistryEntry = Nothing

        ' Sets the procedure id on the action row returned by ActionBO before the registry record
        ' is made.
        ActionBO.GetById(_actionId).Action(0).manproc_id = _managerProcedureId

        Dim allowCreateLetter As Boolean = True
        ' The permission check applies only in enterprise mode. Otherwise creating letters is
        ' always allowed.
        If OBVEVO.Common.Common.g_IsEnterprise Then
            allowCreateLetter = PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Create)
        End If

        'Тип переменной изменен. т.к. много сконвертированного кода по всей форме
        Dim mailType As Integer

        If Not allowCreateLetter Then
            Alert.Warning(Me, PermissionChecker.NotEnoughAccessLevel())
        ElseIf Not Alert.YesNo(Me, "Перенести выбранные документы в реестр?") Then
            Return Nothing
        Else
            Dim mailNumber As String = String.Empty

            Dim sender As String = String.Empty

            If GetSelectedDocument Is Nothing Then
                Alert.Warning(Me, "Нет документов для создания записи в реестре.")
                Return Nothing
            End If

            GetMailTypeFromDocument(mailType, sender, mailNumber)

            ' The last argument is False for this call. Rejected input ends the transfer without
            ' creating anything.
            If Not ValidateTransferInput(mailType, sender, mailNumber, GetSelectedDocument.name, False) Then
                Return Nothing
            Else
                If mailType = DBCommon.MailTypeEnum.MailOut Then
                    ' The selected document's id is passed as the template id and compared with
                    ' template GUIDs in CreateMailOutRecord. With showMailOutForm the user must
                    ' confirm the record in MailOutForm.
                    CreateRegistryEntry = CreateMailOutRecord(GetSelectedDocument.document_id, GetSelectedDocument.name, showMailOutForm:=True)
                End If
            End If
        End If

    End Function

    ''' <summary>
    ''' Resolves the mail type of the selected document. A null or Undefined type becomes MailOut.
    ''' With no selected document, mailType keeps the caller's value and only sender and mailNumber
    ''' are reset.
    ''' </summary>
    Private Sub GetMailTypeFromDocument(ByRef mailType As Integer, ByRef sender As String, ByRef mailNumber As String)

        sender = String.Empty
        mailNumber = String.Empty

        Dim selectedDoc As DocumentDS.DocumentRow = GetSelectedDocument
        If selectedDoc IsNot Nothing Then
            If selectedDoc.Ismail_typeNull Then
                mailType = DBCommon.MailTypeEnum.MailOut
            Else
                mailType = CInt(selectedDoc.mail_type)
                If mailType = DBCommon.MailTypeEnum.Undefined Then mailType = DBCommon.MailTypeEnum.MailOut
            End If

            Return
        End If

    End Sub

    ''' <summary>
    ''' Replaces the generator's parameters with the cached ones unless both refer to the same
    ''' table.
    ''' </summary>
    Private Sub ResetParamsFromCache()
        If Not _generator.Params.Equals(_generationContext.paramCache.Props) Then
            _generator.Params.Clear()
            ' Accepting changes on the cache first means merged rows arrive as Unchanged rather
            ' than carrying pending edits.
            If _generationContext.paramCache.Props.DataSet IsNot Nothing Then _generationContext.paramCache.Props.DataSet.AcceptChanges()
            _generator.Params.Merge(_generationContext.paramCache.Props)
        End If
    End Sub

    ''' <summary>
    ''' Picks the storage folder for a copied document. Later checks overwrite earlier ones, so a
    ''' report beats a creditors' meeting, which beats a workers' meeting, which beats the
    ''' creditors' committee. A document in both committee and report groups goes to the reports
    ''' subfolder. With no group row, the procedure folder root is used.
    ''' </summary>
    Private Function GetCopyFolderPath(selectedDocumentId As Guid) As String

        Dim saveDestination As String = FileStorageBO.GetProcedureFolderPath(_managerId, ObjectId, _procedureId, Nothing)
        Dim secondFolder As String = String.Empty

        Dim group = DocumentGroupValuesBO.GetRowByDocumentId(selectedDocumentId)
        If group IsNot Nothing Then
            If DocumentGroupBO.DocumentsOnCommCreditors.Contains(group.documentgroup_id) Then
                secondFolder = "Комитет кредиторов"
            End If

            If DocumentGroupBO.DocumentsOnWorkerCreditors.Contains(group.documentgroup_id) Then
                secondFolder = "Собрания работников"
            End If

            If DocumentGroupBO.DocumentOnAssembly.Contains(group.documentgroup_id) OrElse
                DocumentGroupBO.DocumentsOnBuildings.Contains(group.documentgroup_id) OrElse
                CommonFM.IsCreditorsRegistry(selectedDocumentId) Then
                secondFolder = "Собрания кредиторов"
            End If

            If CommonFM.IsReportAU(selectedDocumentId) Then
                secondFolder = "Отчеты"
            End If
        End If

        If Not String.IsNullOrEmpty(secondFolder) Then
            saveDestination = System.IO.Path.Combine(saveDestination, secondFolder)
        End If

        Return saveDestination
    End Function

    ''' <summary>
    ''' The cache is restored before and after generation. The outgoing number written by
    ''' FillProcedureProperty applies to this file only and does not stay in the parameters
    ''' afterwards.
    ''' </summary>
    Private Sub GenerateDocument()
        ResetParamsFromCache()
        FillProcedureProperty()

        Dim file As String = GenerationController.GenerateDocumentFromDocx(GetSelectedDocument, _generator, cbAddManagerSign.Checked)
        If cbCopyFile.Checked Then

            Dim fileName As String = String.Format("{0}.{1}", GetSelectedDocument.name, "docx")
            Dim saveDestination As String = GetCopyFolderPath(GetSelectedDocument.document_id)
            ' An empty path from GetNewFilePath skips the copy, and the originally generated file
            ' is opened and logged instead.
            Dim filePathWithName As String = GenerationController.GetNewFilePath(fileName, "docx", saveDestination)
            If Not String.IsNullOrWhiteSpace(filePathWithName) Then
                ' Overwrites an existing file at the target path. From here on, file points at the
                ' copy, so the copy is what opens and what is logged.
                System.IO.File.Copy(file, filePathWithName, True)
                file = filePathWithName
            End If
        End If
        GenerationController.OpenDocument(file)

        ResetParamsFromCache()


        LogsController.AddInfoToLogAboutGenerationDocument(_managerProcedureId, _projectGroupId, GetSelectedDocument.name, file, GetSelectedDocument.document_id, _
                                                            Logs.ActionType.GenerateDocument, Logs.SectionType.Documents, "Document")

        SendDatamartStatistic(DMStatisticSections.FormActionPropsGenerateDocumentFromOpenXML)
    End Sub

    ''' <summary>
    ''' Statistics are sent only when the shared controller is a MainController. Otherwise the call
    ''' does nothing.
    ''' </summary>
    Private Shared Sub SendDatamartStatistic(section As Interop.Datamart.DMStatisticSections)
        Dim controller As MainController = TryCast(AMABaseController.Instance, MainController)
        If controller IsNot Nothing Then
            controller.DoSendStatisticToDatamart(section, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Runs on the open button click. For debt restructuring and property realization it first asks
    ''' for a missing next session date. A plain document is then generated directly. Any other item
    ''' goes through prompts, statistics and warnings before calendar or report generation.
    ''' </summary>
    Private Sub OnProcedureDialogShown(ByVal sender As Object, ByVal e As EventArgs) Handles btnOpen.Click

        If _procedureId.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.DebtRestructuring)) OrElse _procedureId.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization)) Then
            ' The prompt appears only when filtered parameters exist and the procedure has no next
            ' session date yet. Once a date is saved, later clicks skip it.
            If HasFilteredProps AndAlso ProcedureCache.ManagerProcedure(0).Isnext_session_dateNull Then
                Dim nextSessionWindow As New FormEntryData(ProcedureCache.ManagerProcedure(0).procedure_start, ProcedureCache.ManagerProcedure(0).manproc_id)
                nextSessionWindow.ShowDialog()
                If nextSessionWindow.DialogResult = DialogResult.OK Then
                    If Not nextSessionWindow.DateTimeCourt = Nothing Then
                        ProcedureCache.ManagerProcedure(0).next_session_date = nextSessionWindow.DateTimeCourt
                        ' Every filtered parameter gets a value in column 5. The court-session
                        ' parameter gets a full sentence with the date and the court contact's
                        ' address, and all others get the formatted date alone.
                        For Each rowProp As InternalDS.PropsRow In FilteredProps
                            If rowProp.dataname = "date_address_court_session" Then

                                Call FormatCourtSessionDate(nextSessionWindow.DateTimeCourt)
                                Dim dateCourtSession As String = FormatCourtSessionDate(nextSessionWindow.DateTimeCourt)
                                Dim courtsAddress As String = ContactBO.GetContactAddress(ProcedureCache.ManagerProcedure(0).contact_id)
                                rowProp(5) = "Судебное заседание по рассмотрению дела о банкротстве назначено на " & dateCourtSession & " по адресу: " & courtsAddress & "."

                            Else
                                rowProp(5) = FormatCourtSessionDate(nextSessionWindow.DateTimeCourt)
                            End If
                        Next
                        ' Persists the new session date and asks the application to refresh so
                        ' other views pick it up.
                        ManagerProcedureBO.Update(ProcedureCache, Nothing)
                        AMABaseController.Instance.DoCommand("Refresh")
                    End If
                End If
                nextSessionWindow.Dispose()
            End If
        End If

        If GetSelectedDocument IsNot Nothing AndAlso GetSelectedDocument.type = DBCommon.TabElementType.Document Then
            GenerateDocument()
            Return
        Else
            ' Offers to copy request data into the petition only when request data exists, no
            ' recommendation is set, and the user has not turned the question off.
            If RequestDataAdded AndAlso Not _isRecommendationSet AndAlso Settings.Instance.ShowWarningAboutSubstitutionOfDataInTheApplication Then
                Dim messageWarningFrom As New FormMessageWithCheckBox("Подставить в ходатайство данные из запроса?", "Помощник арбитражного управляющего", MessageBoxIcon.Question, MessageBoxButtons.YesNo, 450)
                Dim messageResult As DialogResult = messageWarningFrom.ShowDialog()
                If messageResult = DialogResult.Yes Then
                    Dim selectedRowIndex As Integer = CType(ctlParamGrid.Grid.CurrentRow, Xceed.Grid.DataRow).Index
                    RefreshMailParameters(selectedRowIndex)
                End If

                ' The setting stores the inverse of the checkbox, so ticking it turns the question
                ' off.
                Settings.Instance.ShowWarningAboutSubstitutionOfDataInTheApplication = Not messageWarningFrom.DontShowAgain
                messageWarningFrom.Dispose()
            End If

            If IsCurrentItemInGroupFive() Then
                DirectCast(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.CreateRequestRequestForDeposit, Nothing)
            End If

            If IsCurrentItemInGroupSix() Then
                DirectCast(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.CreateRequestRequest, Nothing)
            End If

            If IsCurrentItemInGroupOne() Then
                DirectCast(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.CreateRequestDebtorReestrUpdateRequest, Nothing)
            End If

            If IsCurrentItemInGroupTwo() Then
                DirectCast(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.CreateRequestCommitteeCreditorsApplication, Nothing)
            End If

            If IsCurrentItemInGroupThree() Then
                DirectCast(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.CreateDocumentApplicationRequestLiquidationDone, Nothing)
            End If

            If _isReportReady Then
                DirectCast(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.FormActionPropsSetPostalAddressAndOpenDocument, Nothing)
            End If

            If _emailChanged Then
                DirectCast(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.FormActionPropsSetContactEmailAndOpenDocument, Nothing)
            End If

            ' Each flag sends its own named statistic. The names are passed as text built from the
            ' numbers.
            If HasPropsOne Then
                Addresses.DataMartStatistic.SendStatisticByName(CStr(486))
            End If

            If HasPropsTwo Then
                Addresses.DataMartStatistic.SendStatisticByName(CStr(487))
            End If

            If HasPropsThree Then
                Addresses.DataMartStatistic.SendStatisticByName(CStr(488))
            End If

            If IsCurrentItemInGroupFour() Then
                ReportWarningDialogs.ShowTransferSumsWarning(Me)
                ReportWarningDialogs.ShowInitialSaldoWarning(False, Me)
            End If

            If IsIoManagerProcedure() AndAlso Settings.Instance.ShowWarningFromManagerIO Then
                Dim message As String = "Внимание! " & vbCrLf & _
                "Все формируемые документы требуют дополнительной" & vbCrLf & _
            "проверки, фраза «исполняющий обязанности» может" & vbCrLf & _
            "быть пропущена. Функционал находится на доработке."

                Dim messageCheckbox As New FormMessageWithCheckBox(message, Nothing, MessageBoxIcon.Warning, MessageBoxButtons.OK, 450)
                messageCheckbox.ShowDialog()

                Settings.Instance.ShowWarningFromManagerIO = Not messageCheckbox.DontShowAgain
                messageCheckbox.Dispose()
            End If

            If _state.State.CurrentItem IsNot Nothing Then
                ' Evaluation short-circuits: the question is asked only for the special document
                ' type when no type-one account exists, and answering No skips generation.
                If Not IsSpecialDocumentType() OrElse HasTypeOneAccount() OrElse Alert.YesNo(DirectCast(sender, IWin32Window), "Для корректного заполнения документа необходимо создать Основной счет должника. Это можно сделать на форме свойств должника, на вкладке ""Счета""." & vbCrLf & vbCrLf & "Сформировать документ без данных Основного счета?") Then

                    If _state.StateT.CurrentItemT.ItemDocumentType = DBCommon.DocumentType.DeliveryIsExpected Then
                        Dim registryForm As New RegistryParamsForm(_managerProcedureId, _managerId, _procedureId, ObjectId, _projectGroupId)
                        registryForm.ShowDialog(Me)
                        registryForm.Dispose()
                    Else
                        Cursor = Cursors.WaitCursor
                        Try
                            ' Generates report parameters only when the calendar dispatcher does
                            ' not handle the item itself.
                            If Not CalendarActionHandler.DispatchCalendarAction(Util.ConvertGuidToLong(_state.StateT.CurrentItemT.Id), Me.AMAState) Then
                                GenerateReportParameters()
                            End If

                            ' The analytics label reflects which of the copy and mail-out boxes
                            ' are ticked, with four possible combinations.
                            Dim typeOfGenerationDocument As String = String.Empty
                            If cbCopyFile.Checked AndAlso cbMailOut.Checked Then
                                typeOfGenerationDocument = "Поставлены обе галочки"
                            ElseIf cbCopyFile.Checked Then
                                typeOfGenerationDocument = "Сохранить в файловом хранилище"
                            ElseIf cbMailOut.Checked Then
                                typeOfGenerationDocument = "Добавить в делопроизводство"
                            Else
                                typeOfGenerationDocument = "Не поставлено ни одной галочки"
                            End If

                            GoogleAnalytics.Instance().SendAction("Документы", "Генерация документов", typeOfGenerationDocument)
                        Catch ex As FileNotFoundGenerationException
                            _logger.Error(ex.ToString())
                            Close()
                        Finally
                            Cursor = Cursors.Default
                        End Try
                    End If
                End If
            End If
        End If

    End Sub


    ''' <summary>
    ''' Reports OK to the caller when the done state changed.
    ''' </summary>
    Private Sub SaveWindowPlacement(ByVal sender As Object, ByVal e As CancelEventArgs) Handles Me.Closing
        If DoneChanged Then
            Me.DialogResult = DialogResult.OK
        End If

        'Сохраняем размер и положение окна формирования
        If Me.Top > 0 Then Settings.Instance.AAWTop = Me.Top
        ' Top and left are stored only when positive, so a zero or negative position keeps the
        ' saved value. Width and height are always stored.
        If Me.Left > 0 Then Settings.Instance.AAWLeft = Me.Left
        Settings.Instance.AAWWidth = Me.Width
        Settings.Instance.AAWHeight = Me.Height
    End Sub

    ''' <summary>
    ''' Unsubscribes from the document list's change event so RefreshDocumentTabs stops running for
    ''' a closed form, then disposes the tab pages.
    ''' </summary>
    Public Sub ReleaseTabs(ByVal sender As Object, ByVal e As EventArgs) Handles Me.FormClosed
        RemoveHandler ActionDocumentList.DocumentsChangeEvent, AddressOf RefreshDocumentTabs
        tabDoc.Dispose()
        tabGeneral.Dispose()
        tabArchive.Dispose()
        tabReport.Dispose()
        tabRecommendation.Dispose()
    End Sub

    ''' <summary>
    ''' chkDone and chkDoneClone mirror each other. Assigning an equal Checked value raises no
    ''' CheckedChanged, so the mutual updates stop after one round.
    ''' </summary>
    Private Sub SyncDoneToClone(ByVal sender As Object, ByVal e As EventArgs) Handles chkDone.CheckedChanged
        Try
            chkDoneClone.Checked = chkDone.Checked

            ValidateDeadlineInputs()

            ' Ticking done switches to the report tab so the report can be entered.
            If chkDone.Checked Then
                tabProps.SelectedTab = tabReport
            End If

            ' DeadlineChanged tracks only a difference from the loaded state, so toggling done on
            ' and back off clears it again.
            If WasDone <> chkDone.Checked Then
                DeadlineChanged = True
            Else
                DeadlineChanged = False
            End If
        Catch ex As Exception
            _logger.Error("Error", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Clone changes also drive report editing: the report box is read-only unless done is ticked.
    ''' </summary>
    Private Sub SyncCloneToDone(ByVal sender As Object, ByVal e As EventArgs) Handles chkDoneClone.CheckedChanged
        Try
            chkDone.Checked = chkDoneClone.Checked
            txtActionReport.ReadOnly = Not chkDone.Checked

            If chkDoneClone.Checked Then
                ' Checking fills today's date into an empty box and unchecking clears it.
                ' OnDoneTextChanged then sets the clone box from the text, which keeps both in
                ' agreement.
                If String.IsNullOrEmpty(txtDate_Done.Text) Then txtDate_Done.Text = Date.Now.ToShortDateString

            Else
                ' Clearing the text makes OnDoneTextChanged untick the clone, which matches the
                ' state that was just set.
                txtDate_Done.Text = String.Empty

            End If

        Catch ex As Exception
            _logger.Error("Error", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Despite the name, this runs when the report text changes. An edit counts as a change only
    ''' while done is ticked.
    ''' </summary>
    Private Sub OnDoneChecked(ByVal sender As Object, ByVal e As EventArgs) Handles txtActionReport.TextChanged
        Try
            If chkDone.Checked Then
                DeadlineChanged = True
            End If
            ValidateDeadlineInputs()
        Catch ex As Exception
            _logger.Error("Error", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Refreshes the document tab only after the form has loaded, so clicks during setup do
    ''' nothing.
    ''' </summary>
    Private Sub OnDocTabSelected(ByVal sender As Object, ByVal e As EventArgs) Handles tabProps.Click
        If tabProps.SelectedTab Is tabDoc AndAlso IsLoaded Then
            RefreshDocumentTab()
        End If
    End Sub

#End Region


#Region "Archive Events"

#Region "DeadlineModification"
    ''' <summary>
    ''' Toggles deadline-modified mode. ClearDeadlineText is True when the new mode differs from the
    ''' stored row value. For example, with stored False, the first click sets it True and a second
    ''' click sets it False again.
    ''' </summary>
    Private Sub OnDeadlineLinkClicked(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs) Handles lnkDeadlineMod.LinkClicked
        ActionBO.GetById(_actionId).Action(0).manproc_id = _managerProcedureId

        DeadlineModified = Not DeadlineModified

        ClearDeadlineText = Not (ActionRow.a_deadline_modified = DeadlineModified)

        UpdateDeadlineMode()

        ValidateDeadlineInputs()

    End Sub

    ''' <summary>
    ''' Compares the typed deadline with the one computed for the action and procedure, and sets
    ''' ClearDeadlineText when they differ. With no procedure row the flag is left as it was.
    ''' </summary>
    Private Sub OnDeadlineChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtDeadline.TextChanged
        Dim table As ManagerProcedureDS.ManagerProcedureDataTable = ProcedureCache.ManagerProcedure

        If table.Count > 0 Then
            Dim deadline As String = String.Empty
            Dim deadlineDate As Date = Util.ParseDate(ViewMngProcActionBO.GetActionDeadline(ActionRow, table(0), deadline))

            Dim textDeadlineDate As Date = Util.ParseDate(txtDeadline.Text)

            ClearDeadlineText = Not Date.Equals(deadlineDate, textDeadlineDate)

        End If
        table = Nothing

        ValidateDeadlineInputs()

    End Sub

#End Region


    ''' <summary>
    ''' The done-date text decides the clone checkbox: any text ticks it and empty text unticks it.
    ''' DocumentsChanged follows only after loading, so filling in stored values does not count as a
    ''' change.
    ''' </summary>
    Private Sub OnDoneTextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtDate_Done.TextChanged

        ValidateDeadlineInputs()

        Dim isDone As Boolean = Not String.IsNullOrEmpty(txtDate_Done.Text)

        chkDoneClone.Checked = isDone

        If Not IsLoading Then
            DocumentsChanged = isDone
        End If
    End Sub

#End Region

    ''' <summary>
    ''' With action entries the lists are refreshed, and action details are reloaded if the document
    ''' tab had been removed. With none, both the document and archive tabs are removed.
    ''' </summary>
    Private Sub RefreshDocumentTabs()
        LoadDocumentItems()
        If ActionEntries.Count > 0 Then
            RefreshActionEntries()
            LoadArchive()
            If tabProps.TabPages.IndexOf(tabDoc) = -1 Then
                LoadActionDetails()
            End If
        Else
            tabProps.TabPages.Remove(tabDoc)
            tabProps.TabPages.Remove(tabArchive)
        End If
    End Sub

    ''' <summary>
    ''' Attaches the value-change handler to each new grid row's value cell so every row gets link
    ''' styling.
    ''' </summary>
    Private Sub OnAddingParamRow(ByVal sender As Object, ByVal e As Xceed.Grid.AddingDataRowEventArgs)
        AddHandler CType(e.DataRow, Xceed.Grid.CellRow).Cells("value").ValueChanged, AddressOf OnParamValueChanged
    End Sub

#Region "Others"

    ''' <summary>
    ''' Shared by all grid cells, so changing a value reuses these two fonts instead of creating new
    ''' ones.
    ''' </summary>
    Private Shared ReadOnly _linkCellFont As New Font("Segoe UI", 10.25F, FontStyle.Underline, GraphicsUnit.Point, CType(204, Byte))
    Private Shared ReadOnly _plainCellFont As New Font("Segoe UI", 10.25F, FontStyle.Regular, GraphicsUnit.Point, CType(204, Byte))

    ''' <summary>
    ''' Cells whose value equals the literal choice text are styled as links. Every other value
    ''' resets font and colour, because the same cell can switch between the two.
    ''' </summary>
    Private Sub OnParamValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim cell As Xceed.Grid.Cell = DirectCast(sender, Xceed.Grid.Cell)

        If Not cell.Value Is Nothing AndAlso CStr(cell.Value) = "Выбрать…" Then
            cell.Font = _linkCellFont
            Dim blueColor As Color = Color.FromArgb(50, 137, 182)
            cell.ForeColor = blueColor
        Else
            cell.Font = _plainCellFont
            cell.ForeColor = Color.Black
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Formats a court session date and time. For documents listed in _hiddenFieldIds it uses date
    ''' plus padded hours and minutes in words, e.g. 9:05 becomes "09 часов 05 минут". Other
    ''' documents use the short date, the year marker and Util.GetTime.
    ''' </summary>
    Private Function FormatCourtSessionDate(ByVal TheDate As Date) As String
        Dim resultDate As Date
        Dim selectedTime As String = String.Empty
        Dim selectedDate As String = String.Empty
        Dim result As String = String.Empty

        If Date.TryParse(TheDate.ToString, resultDate) Then
            If _hiddenFieldIds.Contains(Util.ConvertGuidToLong(DocumentId)) Then
                selectedDate = Util.GetDate(resultDate, Util.DateFormat.ddMMyyyy)
                selectedTime = resultDate.Hour.ToString.PadLeft(2, "0"c) & " часов " &
                               resultDate.Minute.ToString.PadLeft(2, "0"c) & " минут"
                result = String.Format("{0} в {1}", selectedDate, selectedTime)
            Else
                selectedDate = resultDate.ToShortDateString()
                selectedTime = Util.GetTime(resultDate)
                result = String.Format("{0} г. в {1}", selectedDate, selectedTime)
            End If

        Else
            ' If parsing fails, both parts are still empty, so the result holds only the fixed
            ' words.
            result = String.Format("{0} г. в {1}", selectedDate, selectedTime)
        End If
        Return result
    End Function

    ''' <summary>
    ''' Exposes the combo box state typed for DocumentItem. The cast fails if State holds another
    ''' type.
    ''' </summary>
    Public Class DocumentComboBox
        Inherits UCComboBox

        Public ReadOnly Property StateT As UCComboBoxState(Of DocumentItem)
            Get
                Return DirectCast(State, UCComboBoxState(Of DocumentItem))
            End Get
        End Property

    End Class

    ''' <summary>
    ''' A combo item that also carries its document type. OnProcedureDialogShown uses that type to
    ''' choose RegistryParamsForm for deliveries.
    ''' </summary>
    Public Class DocumentItem
        Inherits ComboBoxItem

        Public ItemDocumentType As DBCommon.DocumentType

        Public Sub New(id As System.Guid, title As String, documentType As DBCommon.DocumentType)
            MyBase.New(title, id)
            ItemDocumentType = documentType
        End Sub

        ''' <summary>
        ''' Returning Title makes the combo box display the item's title.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return Title
        End Function

    End Class

    ''' <summary>
    ''' Plain holder of procedure values. The constructor copies its arguments into the fields in
    ''' order.
    ''' </summary>
    Public Class CachedProcedureInfo

        Public SortOrder As Integer
        Public ProcedureId As Guid
        Public ProcedureName As String
        Public ProcedureCode As String
        Public Ticks As Long
        Public CreatedAt As Date
        Public OwnerId As Guid
        Public ParentId As Guid
        Public ReferenceId As Guid
        Public ModifiedAt As Date
        Public Sub New(ByVal order As Integer, ByVal id As Guid, ByVal name As String, ByVal code As String, _
                        ByVal tickCount As Long, ByVal created As Date, _
                        ByVal owner As Guid, ByVal parent As Guid, _
                        ByVal reference As Guid, ByVal modified As Date)
            Me.SortOrder = order
            Me.ProcedureId = id
            Me.ProcedureName = name
            Me.ProcedureCode = code
            Me.Ticks = tickCount
            Me.CreatedAt = created
            Me.OwnerId = owner
            Me.ParentId = parent
            Me.ReferenceId = reference
            Me.ModifiedAt = modified
        End Sub
    End Class

    ''' <summary>
    ''' Returned by the registry methods. A Nothing result or an empty id means no record. MailType
    ''' is not set by the constructor and keeps its default.
    ''' </summary>
    Public Class MailOutResult

        Public MailOutId As Guid
        Public MailNumber As String
        Public MailType As DBCommon.MailTypeEnum

        Public Sub New(id As Guid, number As String)
            Me.MailOutId = id
            Me.MailNumber = number
        End Sub
    End Class

    ''' <summary>
    ''' Holds two strings together.
    ''' </summary>
    Private Class TextPair
        Public FirstText As String
        Public SecondText As String

        Public Sub New(first As String, second As String)
            Me.FirstText = first
            Me.SecondText = second
        End Sub
    End Class

End Class
End Namespace
