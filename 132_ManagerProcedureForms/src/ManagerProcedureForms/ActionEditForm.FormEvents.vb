' Event handlers and helpers for the action edit form. They generate a document from the selected
' template, optionally copy it into the procedure's file storage and register it as outgoing mail.
' They also keep the done checkbox, done date and deadline flags in step, and store the window
' placement on close. A generate click runs a court-session date prompt, statistics and warnings,
' then takes either the GenerateDocument path (type 5 documents) or the request-based path.
' GenerateDocument reloads generator parameters from the shared cache and writes an outgoing mail
' number into them via UpdateMailNumberProp, BuildMailOutRecord and CreateMailOut. It then renders
' the file, copies it to the folder chosen by GetDocumentFolder and logs the result.
Imports System.IO
Imports System.Text.RegularExpressions
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Domain
Imports OBVEVO.Reports
Imports OBVEVO.UI
Imports OBVEVO.UIBase
Imports OBVEVO.FM
Imports OBVEVO.Analytics
Imports GARTARO.UserPermission
Imports GARTARO.Common.CS.AppCommands
Imports GARTARO.Data.CS.CustomMessageBox
Imports GARTARO.Data.CS.CustomMessageBox.Forms
Imports Interop.Datamart
Imports MailOutProps
Imports App.Analytics.CardIndex

Namespace ManagerProcedureForms
  Partial Public Class ActionEditForm

    Inherits Form

    ''' <summary>
    ''' Combo box whose StateT exposes the base State typed to DocumentComboBoxItem, so
    ''' OnGenerateClick can read the current item's Kind without casting.
    ''' </summary>
    Public Class DocumentComboBox
      Inherits UCComboBox
      Public ReadOnly Property StateT As UCComboBoxState(Of DocumentComboBoxItem)
        Get
          Return Me.State
        End Get
      End Property
    End Class

    ''' <summary>
    ''' Combo item that adds a document type to the title and id held by ComboBoxItem;
    ''' OnGenerateClick uses Kind to send creditor-registry documents to their own form.
    ''' </summary>
    Public Class DocumentComboBoxItem
      Inherits ComboBoxItem

      Public Kind As DBCommon.DocumentType

      Public Sub New(pId As Guid, pTitle As String, pDocType As DBCommon.DocumentType)
        MyBase.New(pTitle, pId)
        Me.Kind = pDocType
      End Sub

      ''' <summary>
      ''' Returns only the title, so the combo displays the document name rather than the type name.
      ''' </summary>
      Public Overrides Function ToString() As String
        Return Title
      End Function
    End Class

    ''' <summary>
    ''' Plain holder for one outgoing-mail registry record; the constructor copies every argument
    ''' into the matching field unchanged.
    ''' </summary>
    Public Class MailRegistryEntry
      Public RecordId As Integer
      Public ManagerId As Guid
      Public DocumentName As String
      Public Reference As String
      Public Sequence As Long
      Public SendDate As DateTime
      Public ContactId As Guid
      Public ProjectId As Guid
      Public OwnerId As Guid
      Public Deadline As DateTime

      Public Sub New(pRecordId As Integer, pManagerId As Guid, pDocumentName As String, pReference As String, pSequence As Long,
                     pSendDate As DateTime, pContactId As Guid, pProjectId As Guid, pOwnerId As Guid, pDeadline As DateTime)
        Me.RecordId = pRecordId
        ManagerId = pManagerId
        DocumentName = pDocumentName
        Me.Reference = pReference
        Sequence = pSequence
        SendDate = pSendDate
        ContactId = pContactId
        Me.ProjectId = pProjectId
        Me.OwnerId = pOwnerId
        Deadline = pDeadline
      End Sub
    End Class

    ''' <summary>
    ''' Result of CreateMailOut: the created mail id and the number to show, which can come from the
    ''' properties dialog rather than the generated number.
    ''' </summary>
    Public Class MailOutResult
      Public MailId As Guid
      Public MailNumber As String
      Public MailType As DBCommon.MailTypeEnum

      Public Sub New(pMailId As Guid, pMailNumber As String)
        Me.MailId = pMailId
        MailNumber = pMailNumber
      End Sub
    End Class

    ''' <summary>
    ''' Simple key/value pair of strings.
    ''' </summary>
    Private Class LabelValue
      Public Key As String
      Public Value As String

      Public Sub New(pKey As String, pValue As String)
        Me.Key = pKey
        Me.Value = pValue
      End Sub
    End Class

#Region "Private fields"

#End Region

    ''' <summary>
    ''' Builds one non-list outgoing-mail row for the current procedure, saves it through
    ''' MailOutBO.Create and returns its id and number. Passing Nothing or Date.MinValue for
    ''' sendDate stores the current date and time; any other value is stored with its time stripped.
    ''' type_request starts as "0" and is changed only by the template switch and name check below.
    ''' </summary>
    Private Function CreateMailOut(documentId As Guid, documentName As String, Optional sendDate As DateTime = Nothing, Optional showPropsDialog As Boolean = False) As MailOutResult

      Dim Mail As New MailOutDS
      Dim MailRow As MailOutDS.MailOutRow = MailOutBO.NewMailOutRow(Mail)
      Dim MailNumber As String = MailOutBO.GetNextMailNumber(_procedureId, Nothing)
      MailRow.manproc_id = _procedureId
      MailRow.is_list = False
      MailRow.document_name = documentName
      MailRow.send_date = If(sendDate = Nothing, DateTime.Now, sendDate.Date)
      MailRow.mail_number = MailNumber
      MailRow.Setoriginal_document_idNull()
      MailRow.sender = String.Empty
      MailRow.sender_address = String.Empty
      MailRow.include_report = False
      MailRow.type_request = CStr(0)

      Dim mailOudUID As Guid

      ' Three template groups map to request types "1", "2" and "3"; any other document id keeps
      ' "0".
      Select Case documentId
        Case DBCommon.GetGuid(DBCommon.TplDocumentID.TemplateStayClaimFromRegistrant),
              DBCommon.GetGuid(DBCommon.TplDocumentID.TemplateStayClaimFromLegal)
          DBCommon.SetDbValue(MailRow, "type_request", CStr(1), DBCommon.DBTypeEnum.String)

        Case DBCommon.GetGuid(DBCommon.TplDocumentID.TemplateRequestBankruptFromRegistrant)
          DBCommon.SetDbValue(MailRow, "type_request", CStr(2), DBCommon.DBTypeEnum.String)

        Case DBCommon.GetGuid(DBCommon.TplDocumentID.TemplateRequestCommentsFromRegistrant)
          DBCommon.SetDbValue(MailRow, "type_request", CStr(3), DBCommon.DBTypeEnum.String)
      End Select

      ' A case-insensitive match at the start of the document name overrides any template-based
      ' value with 32. For example, a name starting with that word for a bankruptcy-request
      ' template ends up 32, not 2.
      Dim matchingPatern As String = "^ходатайство"
      Dim prgx As New Regex(matchingPatern, RegexOptions.IgnoreCase)
      If prgx.IsMatch(MailRow.document_name) Then
        MailRow.type_request = 32.ToString()
      End If

      ' Runs before the row is added and saved, so whatever it sets on MailRow is persisted by
      ' Create.
      FillDebtorRequest(MailRow, documentId)

      Mail.MailOut.AddMailOutRow(MailRow)
      mailOudUID = MailOutBO.Create(Mail)

      ' With showPropsDialog, the record already exists before the properties dialog opens. Cancelling
      ' deletes it and returns Nothing. OK returns the number from the dialog's text box, which
      ' may differ from the reserved MailNumber.
      If showPropsDialog Then
        Using ff = New MailOutPropsForm(_procedureId, mailOudUID, Guid.Empty, Nothing, False, True, Nothing, 0)
          If ff.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then
            Return New MailOutResult(MailRow.mail_id, ff.txtMailNumber.Text)
          Else
            MailOutBO.Delete(mailOudUID)
          End If
        End Using
      Else
        LogMailOutCreation(MailRow)
        Return New MailOutResult(MailRow.mail_id, MailNumber)
      End If

      Return Nothing
    End Function

    Private Sub UpdateMailNumberProp(Optional document As DocumentDS.DocumentRow = Nothing)
      ' Acts only when registration is requested and the grid has no matching row. The underscore
      ' placeholder means no real number, so the outgoing-number parameter keeps its old value.
      If cbMailOut.Checked AndAlso Not HasMatchingGridRow() Then
        ' Shows the permission check, the confirmation and possibly the properties dialog; a
        ' Nothing result leaves the parameters untouched.
        Dim mailOutItem = BuildMailOutRecord()
        If mailOutItem IsNot Nothing AndAlso Not String.IsNullOrEmpty(mailOutItem.MailNumber) Then
          If mailOutItem.MailNumber <> "________________" Then
            If mailOutItem.MailId <> Guid.Empty Then
              ' Takes the first generator parameter whose dataname is the embedded outgoing-number
              ' field; if none exists, the number is not written anywhere.
              Dim param = _generator.Params.Rows.Cast(Of InternalDS.PropsRow)().FirstOrDefault(Function(w)
                                                                                                 Return w.dataname = Templates.EmbeddedFields.ОАУ_НомерИсходящего
                                                                                               End Function)
              If param IsNot Nothing Then
                param.value = mailOutItem.MailNumber
              End If

            End If
          End If
        End If
      End If
    End Sub

    ''' <summary>
    ''' Asks for permission and confirmation, validates the selected document's name, then creates a
    ''' mail record with the properties dialog. It returns Nothing on any refusal or failed check,
    ''' and also when the mail type is not 2.
    ''' </summary>
    Private Function BuildMailOutRecord() As MailOutResult
      Dim cActionDocItem As MailOutResult = Nothing
      ActionBO.GetById(_actionId).Action(0).manproc_id = _procedureId
      Dim isCanAdd As Boolean = True

      ' The permission check applies only in that edition flag's mode; otherwise adding is always
      ' allowed.
      If OBVEVO.Common.Common.g_IsProPlus Then
        isCanAdd = PermissionChecker.IsOperationAvailable(CreditorClaims.WorkspaceState.CurrentUser, _projectGroup, CommonEmployer.Create)
      End If

      If Not isCanAdd Then
        Alert.Warning(Me, PermissionChecker.NotEnoughAccessLevel())
        Return Nothing
      End If

      If Not Alert.YesNo(Me, "Перенести выбранные документы в реестр?") Then
        Return Nothing
      End If

      Dim sense As String = String.Empty
      Dim tp As String = String.Empty
      Dim typerequest As Integer

      If GetSelectedDocument Is Nothing Then
        Alert.Warning(Me, "Нет документов для создания записи в реестре.")
        Return Nothing
      End If

      ' GetSelectedDocument is non-null here, so typerequest is always assigned: a null or zero
      ' mail_type becomes 2.
      GetDocumentMailType(typerequest, sense, tp)
      If Not ValidateTransferName(typerequest, sense, tp, GetSelectedDocument.name, False) Then
        Return Nothing
      End If

      If typerequest = 2 Then
        ' Date.MinValue equals Nothing for DateTime, so CreateMailOut stamps the record with the
        ' current time.
        cActionDocItem = CreateMailOut(GetSelectedDocument.document_id, GetSelectedDocument.name, Date.MinValue, True)
      End If

      Return cActionDocItem
    End Function

    ''' <summary>
    ''' Resets both strings to empty and derives typerequest from the selected document's mail_type,
    ''' mapping null or 0 to 2. With no selected document, typerequest keeps the caller's value.
    ''' </summary>
    Private Sub GetDocumentMailType(ByRef typerequest As Integer, ByRef sense As String, ByRef _bankCardNums As String)
      sense = String.Empty
      _bankCardNums = String.Empty

      Dim doc As DocumentDS.DocumentRow = GetSelectedDocument

      If doc IsNot Nothing AndAlso doc.Ismail_typeNull Then
        typerequest = 2
      ElseIf doc IsNot Nothing Then
        typerequest = doc.mail_type
        If typerequest = 0 Then
          typerequest = 2
        End If
      End If
    End Sub

    ''' <summary>
    ''' DataTable.Equals is reference equality, so this reloads only when the generator holds a
    ''' different table from the cache. AcceptChanges on the cache's dataset comes first so the
    ''' merged rows arrive without pending row states.
    ''' </summary>
    Private Sub RefreshParams()
      If Not _generator.Params.Equals(_generationContext.paramCache.Props) Then
        _generator.Params.Clear()
        If _generationContext.paramCache.Props.DataSet IsNot Nothing Then
          _generationContext.paramCache.Props.DataSet.AcceptChanges()
        End If
        _generator.Params.Merge(_generationContext.paramCache.Props)
      End If
    End Sub

    ''' <summary>
    ''' Starts from the procedure's storage folder and appends one subfolder chosen from the
    ''' document's group. The checks run in order and later ones win, so a report document always
    ''' goes to the reports folder even if its group also matches a meetings list. A document with
    ''' no group row stays in the base folder, even if it is a report.
    ''' </summary>
    Private Function GetDocumentFolder(documentId As Guid) As String
      Dim folderPath As String = FileStorageBO.GetProcedureFolderPath(_managerId, ContextId, _procedureId2, Nothing)
      Dim folderName As String = String.Empty
      Dim documentGroupValuesRow = DocumentGroupValuesBO.GetRowByDocumentId(documentId)

      If documentGroupValuesRow IsNot Nothing Then
        If DocumentGroupBO.DocumentsOnCommCreditors.Contains(documentGroupValuesRow.documentgroup_id) Then
          folderName = "Комитет кредиторов"
        End If

        If DocumentGroupBO.DocumentsOnWorkerCreditors.Contains(documentGroupValuesRow.documentgroup_id) Then
          folderName = "Собрания работников"
        End If

        If DocumentGroupBO.DocumentOnAssembly.Contains(documentGroupValuesRow.documentgroup_id) OrElse
          DocumentGroupBO.DocumentsOnBuildings.Contains(documentGroupValuesRow.documentgroup_id) OrElse
          CommonFM.IsCreditorsRegistry(documentId) Then
          folderName = "Собрания кредиторов"
        End If

        If CommonFM.IsReportAU(documentId) Then
          folderName = "Отчеты"
        End If
      End If

      If Not String.IsNullOrEmpty(folderName) Then
        folderPath = Path.Combine(folderPath, folderName)
      End If

      Return folderPath
    End Function

    Private Sub GenerateDocument()
      ' Sync parameters from the cache before the mail number is written into the generator's
      ' copy.
      RefreshParams()
      UpdateMailNumberProp()
      Dim tPath As String = Docum.Controllers.GenerationController.GenerateDocumentFromDocx(GetSelectedDocument, _generator, cbAddManagerSign.Checked)
      If cbCopyFile.Checked Then
        ' The copy is named after the document with a .docx extension. If GetNewFilePath returns a
        ' blank path, the generated file is opened from its original location instead.
        Dim documentFullName = String.Format("{0}.{1}", GetSelectedDocument.name, "docx")
        Dim destinationFolder = GetDocumentFolder(GetSelectedDocument.document_id)
        Dim path = Docum.Controllers.GenerationController.GetNewFilePath(documentFullName, "docx", destinationFolder)
        If Not String.IsNullOrWhiteSpace(path) Then
          File.Copy(tPath, path, True)
          tPath = path
        End If
      End If

      Docum.Controllers.GenerationController.OpenDocument(tPath)
      ' Запись в лог.
      RefreshParams()
      LogsController.AddInfoToLogAboutGenerationDocument(_procedureId, FolderId,
                                                         GetSelectedDocument.name, tPath, GetSelectedDocument.document_id, Logs.ActionType.GenerateDocument,
                                                         Logs.SectionType.Documents, "Document")
      SendStatistic(DMStatisticSections.FormActionPropsGenerateDocumentFromOpenXML)
    End Sub

    ''' <summary>
    ''' Sends a statistics section only when the app controller is a MainController; otherwise the
    ''' call does nothing.
    ''' </summary>
    Private Shared Sub SendStatistic(section As DMStatisticSections)
      Dim controller As MainController = TryCast(AMABaseController.Instance, MainController)
      If controller IsNot Nothing Then
        controller.DoSendStatisticToDatamart(section, Nothing)
      End If
    End Sub

    ''' <summary>
    ''' Handles the generate button. It asks for a missing court session date for two procedure
    ''' types, then sends type 5 documents to GenerateDocument and returns. Otherwise it runs
    ''' prompts and statistics and builds the document through the request path or
    ''' GenerateDocumentParameters.
    ''' </summary>
    Private Sub OnGenerateClick(sender As Object, e As EventArgs) Handles btnOpen.Click
      Dim entryForm As FormEntryData
      If _procedureId2.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.DebtRestructuring)) OrElse
        _procedureId2.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization)) Then
        ' The prompt appears only when linked documents exist and no next session date is stored.
        ' A cancelled dialog or an empty date leaves the procedure unchanged.
        If _hasLinkedDocs AndAlso ProcedureCache.ManagerProcedure(0).Isnext_session_dateNull() Then
          entryForm = New FormEntryData(ProcedureCache.ManagerProcedure(0).procedure_start, ProcedureCache.ManagerProcedure(0).manproc_id)
          entryForm.ShowDialog()
          If entryForm.DialogResult = System.Windows.Forms.DialogResult.OK AndAlso entryForm.DateTimeCourt <> DateTime.MinValue Then
            ProcedureCache.ManagerProcedure(0).next_session_date = entryForm.DateTimeCourt
            ' The parameter named date_address_court_session gets a full sentence with the court
            ' contact's address; every other hidden parameter gets just the formatted date and
            ' time.
            For Each prop As InternalDS.PropsRow In _hiddenProps
              If prop.dataname = "date_address_court_session" Then
                FormatSessionDate(entryForm.DateTimeCourt)
                Dim sessionText As String = FormatSessionDate(entryForm.DateTimeCourt)
                Dim courtAddress As String = ContactBO.GetContactAddress(ProcedureCache.ManagerProcedure(0).contact_id)
                prop(5) = "Судебное заседание по рассмотрению дела о банкротстве назначено на " & sessionText & " по адресу: " & courtAddress & "."
              Else
                prop(5) = FormatSessionDate(entryForm.DateTimeCourt)
              End If
            Next
            ' Saves the new session date and tells the app to refresh so other views see it.
            ManagerProcedureBO.Update(ProcedureCache, Nothing)
            AMABaseController.Instance.DoCommand("Refresh")
          End If
          entryForm.Dispose()
        End If
      End If

      ' Type 5 documents skip all statistics, warnings and the cash-account check below.
      If GetSelectedDocument IsNot Nothing AndAlso GetSelectedDocument.type = 5 Then
        GenerateDocument()
        Return
      End If

      ' The prompt is skipped when a registry mail is chosen or the user has turned it off. The
      ' don't-show-again choice is saved whatever the answer is.
      If _hasRequestDataParam AndAlso Not MailOutChosen AndAlso Settings.Instance.ShowWarningAboutSubstitutionOfDataInTheApplication Then
        Dim substitutionMessage As New FormMessageWithCheckBox("Подставить в ходатайство данные из запроса?", "Помощник арбитражного управляющего", MessageBoxIcon.Question, MessageBoxButtons.YesNo, 450)
        If substitutionMessage.ShowDialog() = System.Windows.Forms.DialogResult.Yes Then
          Dim rowIndex As Integer = CType(ctlParamGrid.Grid.CurrentRow, Xceed.Grid.DataRow).Index
          FillRequestParams(rowIndex)
        End If
        Settings.Instance.ShowWarningAboutSubstitutionOfDataInTheApplication = Not substitutionMessage.DontShowAgain
        substitutionMessage.Dispose()
      End If

      ' These checks are independent, so one click can send several statistics sections.
      If IsItemOfKindE() Then
        DirectCast(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.CreateRequestRequestForDeposit, Nothing)
      End If
      If IsItemOfKindF() Then
        DirectCast(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.CreateRequestRequest, Nothing)
      End If
      If IsItemOfKindA() Then
        DirectCast(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.CreateRequestDebtorReestrUpdateRequest, Nothing)
      End If
      If IsItemOfKindB() Then
        DirectCast(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.CreateRequestCommitteeCreditorsApplication, Nothing)
      End If
      If IsItemOfKindC() Then
        DirectCast(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.CreateDocumentApplicationRequestLiquidationDone, Nothing)
      End If
      If PostalAddressSelected Then
        DirectCast(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.FormActionPropsSetPostalAddressAndOpenDocument, Nothing)
      End If
      If ContactEmailSelected Then
        DirectCast(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.FormActionPropsSetContactEmailAndOpenDocument, Nothing)
      End If
      If _hasSpouseParam Then
        DataMartStatisticSender.SendStatisticBySection(CStr(486))
      End If
      If _hasRequestParam Then
        DataMartStatisticSender.SendStatisticBySection(CStr(487))
      End If
      If _hasOtherParam Then
        DataMartStatisticSender.SendStatisticBySection(CStr(488))
      End If
      If IsItemOfKindD() Then
        ReportWarningDialogs.ShowTransferSumsWarning(Me)
        ReportWarningDialogs.ShowInitialSaldoWarning(False, Me)
      End If

      ' Same don't-show-again pattern as the substitution prompt, for managers acting in that
      ' role.
      If IsIoManager() AndAlso Settings.Instance.ShowWarningFromManagerIO Then
        Dim warningText As String = "Внимание! " & vbCrLf &
                                    "Все формируемые документы требуют дополнительной" & vbCrLf &
                                    "проверки, фраза «исполняющий обязанности» может" & vbCrLf &
                                    "быть пропущена. Функционал находится на доработке."
        Dim warningForm As New FormMessageWithCheckBox(warningText, Nothing, MessageBoxIcon.Exclamation, MessageBoxButtons.OK, 450)
        warningForm.ShowDialog()
        Settings.Instance.ShowWarningFromManagerIO = Not warningForm.DontShowAgain
        warningForm.Dispose()
      End If

      If State.State.CurrentItem IsNot Nothing Then
        ' Proceeds unless the item is a special one without a main cash account and the user
        ' declines to continue without it.
        If Not IsSpecialItem() OrElse HasCashAccount() OrElse
          Alert.YesNo(CType(sender, IWin32Window), "Для корректного заполнения документа необходимо создать Основной счет должника. Это можно сделать на форме свойств должника, на вкладке ""Счета""." & vbCrLf & vbCrLf & "Сформировать документ без данных Основного счета?") Then
          ' Creditor registry documents are produced by their own parameter form, so nothing below
          ' runs for them.
          If State.StateT.CurrentItemT.Kind = DBCommon.DocumentType.CreditorRegistry Then
            Dim registryForm As New RegistryParamsForm(_procedureId, _managerId, _procedureId2, ContextId, FolderId)
            registryForm.ShowDialog(Me)
            registryForm.Dispose()
            Return
          End If

          Me.Cursor = Cursors.WaitCursor
          Try
            ' GenerateDocumentParameters runs only when the request-based open reports false.
            If Not DocumentActions2.OpenDocumentForRequest(Util.ConvertGuidToLong(State.StateT.CurrentItemT.Id), AMAState) Then
              GenerateDocumentParameters()
            End If

            Dim generationMode As String = String.Empty
            ' Maps the two checkboxes to one of four analytics labels, e.g. only cbMailOut checked
            ' gives the add-to-records label.
            If cbCopyFile.Checked AndAlso cbMailOut.Checked Then
              generationMode = "Поставлены обе галочки"
            ElseIf cbCopyFile.Checked Then
              generationMode = "Сохранить в файловом хранилище"
            ElseIf cbMailOut.Checked Then
              generationMode = "Добавить в делопроизводство"
            Else
              generationMode = "Не поставлено ни одной галочки"
            End If
            GoogleAnalytics.Instance().SendAction("Документы", "Генерация документов", generationMode)
          Catch ex As FileNotFoundGenerationException
            _log.Error(ex.ToString())
            Close()
          Finally
            Me.Cursor = Cursors.Default
          End Try
        End If
      End If
    End Sub

    ''' <summary>
    ''' On close, marks the dialog accepted when requested and stores window placement. Top and Left
    ''' are saved only when positive, so a window at or above the screen edge keeps the previous
    ''' saved position; size is always saved.
    ''' </summary>
    Private Sub OnFormClosing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing

      If _acceptOnClose Then
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
      End If

      If Me.Top > 0 Then
        Settings.Instance.AAWTop = Me.Top
      End If
      If Me.Left > 0 Then
        Settings.Instance.AAWLeft = Me.Left
      End If
      Settings.Instance.AAWWidth = Me.Width
      Settings.Instance.AAWHeight = Me.Height

    End Sub

    Public Sub DisposeTabs(sender As Object, e As EventArgs) Handles Me.FormClosed
      ' Unsubscribes first so later document-list changes do not call RefreshTabs on this closed
      ' form.
      RemoveHandler ActionDocumentList.DocumentsChangeEvent, AddressOf RefreshTabs
      tabDoc.Dispose()
      tabGeneral.Dispose()
      tabArchive.Dispose()
      tabReport.Dispose()
      tabRecommendation.Dispose()
    End Sub

    ''' <summary>
    ''' Обработчик нажатия на галочку Отметка о выполнении.
    ''' </summary>
    Private Sub SyncDoneToClone(sender As Object, e As EventArgs) Handles chkDone.CheckedChanged
      Try
        ' Copying to the clone raises its handler, which copies back; CheckBox raises
        ' CheckedChanged only on a real change, so the pair settles after one round.
        chkDoneClone.Checked = chkDone.Checked
        ValidateInputs()
        If chkDone.Checked Then
          tabProps.SelectedTab = tabReport
        End If

        ' _doneChanged is true only while the box differs from the done state loaded into _isDone;
        ' checking and then unchecking returns it to false.
        If _isDone <> chkDone.Checked Then
          _doneChanged = True
        Else
          _doneChanged = False
        End If
      Catch ex As Exception
        _log.Error("Error", ex)
      End Try
    End Sub

    ''' <summary>
    ''' Обработчик нажатия на галочку Отметка о выполнении.
    ''' </summary>
    Private Sub SyncCloneToDone(sender As Object, e As EventArgs) Handles chkDoneClone.CheckedChanged
      Try
        chkDone.Checked = chkDoneClone.Checked
        ' The report text is editable only while the action is marked done.
        txtActionReport.ReadOnly = Not chkDone.Checked
        If chkDoneClone.Checked Then
          ' Checking fills today's date only if the field is empty, keeping an entered date;
          ' unchecking clears it.
          If String.IsNullOrEmpty(txtDate_Done.Text) Then txtDate_Done.Text = DateTime.Now.ToShortDateString()
        Else
          txtDate_Done.Text = String.Empty
        End If
      Catch ex As Exception
        _log.Error("Error", ex)
      End Try
    End Sub

    ''' <summary>
    ''' Обработчик изменения текста в поле "Отчет о выполнении" на вкладке "Отчет".
    ''' </summary>
    Private Sub OnDoneChecked(sender As Object, e As EventArgs) Handles txtActionReport.TextChanged
      Try

        ' Any report edit while the action is marked done counts as a change to the done state.
        If chkDone.Checked Then _doneChanged = True

        ValidateInputs()

      Catch ex As Exception
        _log.Error("Error", ex)
      End Try
    End Sub

    ''' <summary>
    ''' Обработчик нажатия на вкладку СВОЙСТВА.
    ''' </summary>
    Private Sub OnDocTabSelected(sender As Object, e As EventArgs) Handles tabProps.Click
      ' Ignores clicks before loading finishes, and on tabs other than the document tab.
      If tabProps.SelectedTab Is tabDoc AndAlso _isLoaded Then
        ReloadParamGrid()
      End If
    End Sub

    Private Sub OnDeadlineLinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkDeadlineMod.LinkClicked
      ' Toggles the manual-deadline mode. _deadlineModified2 is true when the toggled value
      ' differs from the saved a_deadline_modified: saved False, one click gives True/True, a
      ' second click gives False/False.
      ActionBO.GetById(_actionId).Action(0).manproc_id = _procedureId

      _deadlineModified = Not _deadlineModified

      _deadlineModified2 = Not (_viewActionRow.a_deadline_modified = _deadlineModified)
      ApplyDeadlineMode()
      ValidateInputs()
    End Sub

    ''' <summary>
    ''' Обработчик изменения ЗАПЛАНИРОВАННОЙ ДАТЫ ОКОНЧАНИЯ
    ''' </summary>
    Private Sub UpdateDeadlineFlag(sender As Object, e As EventArgs) Handles txtDeadline.TextChanged
      ' Compares the deadline computed for the action and procedure with the typed date. With no
      ' procedure row, _deadlineModified2 keeps its previous value.
      Dim procedure As ManagerProcedureDS.ManagerProcedureDataTable = ProcedureCache.ManagerProcedure
      If procedure.Count > 0 Then
        Dim dealine_initial As String = String.Empty
        Dim deadline As Date = Util.ParseDate(ViewMngProcActionBO.GetActionDeadline(_viewActionRow, procedure.Item(0), dealine_initial), Util.DateFormat.ShortDate)
        Dim d_loadeddeadline As Date = Util.ParseDate(txtDeadline.Text, Util.DateFormat.ShortDate)
        _deadlineModified2 = Not Date.Equals(deadline, d_loadeddeadline)
      End If
      procedure = Nothing

      ValidateInputs()
    End Sub

    ''' <summary>
    ''' Обработчик изменения ДАТЫ ОТМЕТКИ О ВЫПОЛНЕНИИ.
    ''' </summary>
    Private Sub OnDoneDateChanged(sender As Object, e As EventArgs) Handles txtDate_Done.TextChanged
      ValidateInputs()
      ' A non-empty date ticks the clone, which through the sync handlers ticks chkDone too; an
      ' empty date unticks them. _descriptionChanged follows the date only when _doneManuallySet
      ' is false.
      Dim isDone As Boolean = Not String.IsNullOrEmpty(txtDate_Done.Text)
      chkDoneClone.Checked = isDone
      If Not _doneManuallySet Then
        _descriptionChanged = isDone
      End If
    End Sub

#Region "Вкладка ДЕЙСТВИЯ"

    ''' <summary>
    ''' Reloads the action's documents. If there are none, the document and archive tabs are
    ''' removed. If there are some and the document tab is absent, the action view is rebound
    ''' instead of keeping the current layout.
    ''' </summary>
    Private Sub RefreshTabs()
      LoadDocumentItems()
      If _documentItems.Count > 0 Then
        RefreshDocuments()
        LoadArchive()
        If tabProps.TabPages.IndexOf(tabDoc) = -1 Then
          BindActionView()
          Return
        End If
      Else
        tabProps.TabPages.Remove(tabDoc)
        tabProps.TabPages.Remove(tabArchive)
      End If
    End Sub

    Private Sub OnAddingParamRow(sender As Object, e As Xceed.Grid.AddingDataRowEventArgs)
      ' Every new parameter row's value cell restyles itself whenever its value changes.
      AddHandler CType(e.DataRow, Xceed.Grid.CellRow).Cells("value").ValueChanged, AddressOf ApplyValueCellStyle
    End Sub

#End Region

    ''' <summary>
    ''' Shared fonts reused by every value cell: underlined for the placeholder, regular otherwise.
    ''' </summary>
    Private Shared ReadOnly _linkCellFont As New Font("Segoe UI", 10.25F, FontStyle.Underline, GraphicsUnit.Point, 204)
    Private Shared ReadOnly _plainCellFont As New Font("Segoe UI", 10.25F, FontStyle.Regular, GraphicsUnit.Point, 204)

    ''' <summary>
    ''' The "Выбрать…" placeholder is drawn underlined and in a link colour; any other value,
    ''' including Nothing, is drawn plain and black.
    ''' </summary>
    Private Sub ApplyValueCellStyle(sender As Object, e As EventArgs)
      Dim cell As Xceed.Grid.Cell = CType(sender, Xceed.Grid.Cell)
      If cell.Value IsNot Nothing AndAlso CStr(cell.Value) = "Выбрать…" Then
        cell.Font = _linkCellFont
        Dim linkColor As Color = Color.FromArgb(50, 137, 182)
        cell.ForeColor = linkColor
      Else
        cell.Font = _plainCellFont
        cell.ForeColor = Color.Black
      End If
    End Sub

    ''' <summary>
    ''' Formats the session date in one of two styles. If the current item is in _hiddenParamIds, it
    ''' uses a long date with hours and minutes zero-padded, e.g. 9:05 gives "09 часов 05 минут".
    ''' Otherwise it uses the short date, " г. в " and Util.GetTime. If the round-trip parse fails,
    ''' only the separator text is returned.
    ''' </summary>
    Private Function FormatSessionDate(sessionDate As DateTime) As String
      Dim parsedDate As DateTime
      Dim timeText As String = String.Empty
      Dim dateText As String = String.Empty
      Dim result As String = String.Empty
      If DateTime.TryParse(sessionDate.ToString(), parsedDate) Then
        If _hiddenParamIds.Contains(Util.ConvertGuidToLong(ItemId)) Then
          dateText = Util.GetDate(parsedDate, Util.DateFormat.LongDate)
          timeText = parsedDate.Hour.ToString().PadLeft(2, "0"c) & " часов " & parsedDate.Minute.ToString().PadLeft(2, "0"c) & " минут"
          result = String.Format("{0} в {1}", dateText, timeText)
        Else
          dateText = parsedDate.ToShortDateString()
          timeText = Util.GetTime(parsedDate)
          result = String.Format("{0} г. в {1}", dateText, timeText)
        End If
      Else
        result = String.Format("{0} г. в {1}", dateText, timeText)
      End If
      Return result
    End Function

    ''' <summary>
    ''' Compares the argument as given with the lowercased sender of SelectedMailOut, so "Sender"
    ''' does not match "sender"; callers pass lowercase text.
    ''' </summary>
    Private Function IsSenderMatch(sender As String) As Boolean
      Return sender = SelectedMailOut.sender.ToLower()
    End Function

  End Class
End Namespace
