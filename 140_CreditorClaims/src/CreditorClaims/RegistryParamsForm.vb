' Lets the user choose which creditor-registry sections to print, a document date and output
' options, then produces each chosen section as a Word or PDF file. Load reads the procedure and
' manager records and runs DeptorBO.IsBuilder, which decides the third-queue bit and whether the B
' queue is usable. Every checkbox or text change reruns Validate, which decides whether OK is
' enabled. OK calls one Show method per chosen section. Each builds a generator from shared form
' state (SelectedOption, SelectedDates, ProcedureTypeName, the extract creditor) and passes it to
' ShowDocument, which writes the footer, gets the file, may convert or copy it, opens it and logs
' it.
Imports OBVEVO
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Reports.BO
Imports OBVEVO.Common
Imports Common = OBVEVO.Common
Imports OBVEVO.Reports
Imports OBVEVO.Common.Util
Imports OBVEVO.Common.Validation
Imports OBVEVO.Data.LogsController
Imports OBVEVO.Domain.Logs
Imports OBVEVO.Analytics

Namespace CreditorClaims
Public Class RegistryParamsForm

#Region " Constructor "
    ''' <summary>
    ''' The parameterless constructor leaves every id at Guid.Empty, so Load would look up an empty
    ''' procedure; the five-id overload below is the one that sets them.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        InitializeComponent()

        ' Reports the screen view using the form caption that InitializeComponent has just set.
        GoogleAnalytics.Instance.SendScreen(Me.Text)
    End Sub

    Public Sub New(ByVal pProcType As Guid, ByVal pManagerID As Guid, ByVal pArbitID As Guid, ByVal pDeptorID As Guid, ByVal pProcReg As Guid)
        Me.New()
        _procTypeID = pProcType
        _mgrID = pManagerID
        _arbitID = pArbitID
        _deptorID = pDeptorID
        _procID = pProcReg
        ' Combines four of the ids into the single key every generator receives; _procID is not
        ' part of it and is used only when logging the generated file.
        _mgrProcID = LongMgrProcID.Create(_procTypeID, _mgrID, _arbitID, _deptorID)
    End Sub

#End Region

    Protected Const ListSeparator As Char = ","c

#Region " Ïðèâàòíûå ïåðåìåííûå "

    Private _procTypeID As Guid = Guid.Empty

    Private _mgrID As Guid = Guid.Empty

    Private _arbitID As Guid = Guid.Empty

    Private _deptorID As Guid = Guid.Empty

    Private _procID As Guid = Guid.Empty

    ''' <summary>
    ''' Set in Load from DeptorBO.IsBuilder; it changes the bit for the third queue in
    ''' SelectedOption and decides whether cbQueueB counts in Validate, btnOk_Click and the
    ''' select-all logic.
    ''' </summary>
    Private _isPriorLiquidationQuotaActive As Boolean

    Private _dsManagerProcedure As ManagerProcedureDS

    Private _mgrProcID As LongMgrProcID

    ''' <summary>
    ''' Cache for StorageFolderPath, filled on first use so the folder lookup runs once per form.
    ''' </summary>
    Private managerSupportFolderPath As String = String.Empty

#End Region

#Region " Âû÷èñëÿåìûå ñâîéñòâà "

  ''' <summary>
  ''' Îïðåäåëÿåò çíà÷åíèå ÷åêáîêñîâ è ïåðåêëþ÷àòåëåé íà ôîðìå
  ''' </summary>
  Private ReadOnly Property SelectedOption() As Byte
    Get
      ' Builds a bit set that the generators receive. Example: cbQueue1 and cbQueue3 checked with
      ' the flag off gives 1 + 4 = 5; with the flag on, queue 3 adds 16 instead, giving 17;
      ' cbOutOfRegistry adds 8 more.
      Dim _result As Byte

      If cbQueue1.Checked Then _result += CByte(1)

      If cbQueue2.Checked Then _result += CByte(2)

      If cbQueue3.Checked Then
          _result += CByte(If(_isPriorLiquidationQuotaActive, 16, 4))
      End If

      If cbQueueB.Checked Then _result += CByte(4)

      If cbOutOfRegistry.Checked Then _result += CByte(8)

      Return CByte(_result)
    End Get
  End Property

  ''' <summary>
  ''' Íàèìåíîâàíèå ïðîöåäóðû
  ''' </summary>
  Private ReadOnly Property ProcedureTypeName() As String
    Get
      ' Reads the first procedure row, so it needs Load to have filled _dsManagerProcedure and
      ' passed its empty-row check.
      Return _dsManagerProcedure.ManagerProcedure(0).p_name
    End Get
  End Property

  ''' <summary>
  ''' Âîçâðàùàåò âûáðàííûå äàòû
  ''' </summary>
  Private ReadOnly Property SelectedDates() As Date()
    Get
      ' Reparses the masked date text on every call and returns a one-element array; ShowDocument
      ' reads element 0 for the footer date.
      Return New Date() {ParseDate(Me.mtbDocumentDate.Text, DateFormat.dot)}
    End Get
  End Property

#End Region

#Region " Åäèíñòâåííûé îáúåèêò  êîòîðûé äîñòóïíûé èçâíå ôîðìû "

  Private Sub FormRegistryParam_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' Evaluated before the license check so the flag is ready even when the procedure only
        ' gets a warning.
        _isPriorLiquidationQuotaActive = DeptorBO.IsBuilder(_deptorID, Nothing)
        Select Case LicenseManager.GetProcedureState(_procTypeID)
            Case ItemState.WarningState
                Alert.Warning(Nothing, Common.Settings.Instance.ProcedureWarningOnlyMessage)
            Case ItemState.ReadOnlyState
                ' A read-only procedure closes the form right after the message, and Exit Sub
                ' skips all data loading.
                ProcedureReadonlyDialog.ShowProcedureMessageOwned(Me)
                Me.Close()
                Exit Sub
        End Select

        Try
            ' The B queue checkbox is enabled and pre-checked only when the flag is set; otherwise
            ' it keeps its designer state.
            If _isPriorLiquidationQuotaActive Then
                Me.cbQueueB.Enabled = True
                Me.cbQueueB.Checked = True
            End If
            _dsManagerProcedure = ManagerProcedureBO.GetById(_mgrID, _arbitID, _deptorID)

            ' An empty result is turned into an exception so the Catch below shows it and closes
            ' the form, instead of later failing in ProcedureTypeName.
            If _dsManagerProcedure.ManagerProcedure.Count = 0 Then Throw New Exception("Процедура не найдена")

            'Åñëè ó ìåíåäæåðà íå óñòàíîâëåíî èçîáðàæåíèå ïîäïèñüþ, ÷åêáîêñ âíèçó ñîõðàíÿåì íåàêòèâíûì
            If ManagerBO.GetById(_mgrID).Manager(0).Issign_imageNull Then
                Me.cbAddManagerSign.Checked = False
                Me.cbAddManagerSign.Enabled = False
            End If

            ' The default document date is tomorrow, written in the same dot format that
            ' SelectedDates parses.
            Me.mtbDocumentDate.Text = GetDate(Date.Now.AddDays(1), DateFormat.dot)
            ' The previous registry holder's name is filled only when the procedure has an owner
            ' contact and that contact is found; otherwise the text box stays empty.
            If Not _dsManagerProcedure.ManagerProcedure(0).Isowner_contact_idNull Then
                Dim _contactDS As ContactDS = ContactBO.GetById(_dsManagerProcedure.ManagerProcedure(0).owner_contact_id, Nothing)
                If _contactDS.Contact.Count > 0 Then
                    Me.txtOldRegistryHolder.Text = ContactBO.GetReadableName(_contactDS.Contact(0))
                End If
            End If
            ' Called once after filling the fields so OK starts in the correct enabled state.
            Validate()
        Catch ex As Exception
            Alert.ShowErrorBox(ex)
            Me.Close()
        End Try
  End Sub

  ''' <summary>
  ''' Rebuilds the validation context on each call. The date must be present and valid. The creditor
  ''' name is required only for an extract, and is marked valid otherwise so no stale error tip
  ''' remains.
  ''' </summary>
  Private Sub Validate()
    Dim vc As ValidationContext = New ValidationContext(Me.tipValidation)

    vc.ValidateDate(Me.mtbDocumentDate, False)
    vc.ValidateRequired(Me.mtbDocumentDate)
    If cbRegistryExtract.Checked Then
      vc.ValidateRequired(tbCreditorName, -1, False)
    Else
      vc.MarkValid(tbCreditorName)
    End If

        ' OK needs valid input plus at least one section; cbQueueB counts only when the flag is
        ' set, matching how btnOk_Click decides whether to print by queues.
        btnOk.Enabled = vc.Validated AndAlso ((cbQueue1.Checked OrElse cbQueue2.Checked OrElse cbQueue3.Checked OrElse cbOutOfRegistry.Checked OrElse cbPriorLiquidationQuota.Checked) OrElse (_isPriorLiquidationQuotaActive AndAlso cbQueueB.Checked))
  End Sub

  Private Sub FormRegistryParam_ControlChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles mtbDocumentDate.TextChanged, tbCreditorName.TextChanged, txtOldRegistryHolder.TextChanged, cbPriorLiquidationQuota.CheckedChanged
    Validate()
  End Sub

#End Region

#Region " Ìåòîäû, ñâÿçàííûå ñ ôîðìèðîâàíèåì îò÷åòà "
    Private Sub btnOk_Click(sender As Object, e As EventArgs) Handles btnOk.Click
        Me.Cursor = Cursors.WaitCursor
        Try
            ' The country notice is shown until the user ticks its "don't show again" box, whose
            ' state is saved back to settings.
            If Not Common.Settings.Instance.DoNotShowMessageAboutCountryInRegistry Then
                Dim msg As String = $"У всех кредиторов в адресе для почтовых уведомлений и адресе местонахождения будет указана {Common.Settings.Instance.DefaultCountryForContact}.{vbNewLine}Если в реестре есть кредиторы, являющиеся иностранными лицами, то укажите наименование страны у этих кредиторов."
                Dim messageBox = New Global.GARTARO.Data.CS.CustomMessageBox.FormMessageWithCheckBox(msg, Nothing, MessageBoxIcon.Asterisk, MessageBoxButtons.OK, 450)
                messageBox.ShowDialog(Me)
                Common.Settings.Instance.DoNotShowMessageAboutCountryInRegistry = messageBox.DontShowAgain
            End If

            Dim _uiBase As MainController = DirectCast(UIBase.AMABaseController.Instance, MainController)
            ' Queues 1–3 and, when the flag is set, queue B all go into one by-queues document,
            ' since SelectedOption carries their bits together.
            Dim byQueues = cbQueue1.Checked OrElse cbQueue2.Checked OrElse cbQueue3.Checked OrElse (_isPriorLiquidationQuotaActive AndAlso cbQueueB.Checked)
            If byQueues Then
                ' Each checked section produces its own document in turn; an exception in one
                ' skips the ones after it and goes to the Catch.
                ShowDocumentByQueues()
            End If
            If cbOutOfRegistry.Checked Then
                ShowDocumentOutOfRegistry()
            End If

            If cbPriorLiquidationQuota.Checked Then
                ShowPriorLiquidationQuotaDocument()
            End If

            ' One print statistic is sent per click regardless of how many sections were produced,
            ' plus one PDF statistic when PDF output is selected.
            If byQueues OrElse cbOutOfRegistry.Checked OrElse cbPriorLiquidationQuota.Checked Then
                _uiBase.DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.PrintRegistry, Nothing)
            End If
            If (byQueues OrElse cbOutOfRegistry.Checked OrElse cbPriorLiquidationQuota.Checked) AndAlso rbtnPdf.Checked Then
                _uiBase.DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.PrintRegistryPDF, Nothing)
            End If
        Catch ex As Exception
            Alert.ShowErrorBox(ex)
            ' Clears any dialog result so the form stays open after an error and the user can
            ' retry.
            DialogResult = DialogResult.None
        Finally
            Me.Cursor = Cursors.Default
        End Try
  End Sub

  Private Sub ShowDocumentByQueues()
    ' For an extract the creditor's contact id from the Tag, set by the creditor lookup, is passed
    ' as the name argument, while the visible name is set separately on CreditorName.
    Dim nameExtract As String = If(cbRegistryExtract.Checked, tbCreditorName.Tag.ToString, String.Empty)
    ' Nothing rather than an empty string is passed when the previous holder is not to be shown.
    Dim outerRegistryHolder As String = If(cbOldRegistryHolder.Checked, txtOldRegistryHolder.Text, Nothing)

    Dim format As RegistryGenerator.CreditorRegistryFormat = If(cbRegistryExtract.Checked, RegistryGenerator.CreditorRegistryFormat.Extract, RegistryGenerator.CreditorRegistryFormat.New)
    Dim _generator As New RegistryGenerator(_mgrProcID, format, Nothing, SelectedDates, outerRegistryHolder, SelectedOption, nameExtract, ProcedureTypeName, Date.MinValue, cbCheckSignCountForPercent.Checked)
    If cbRegistryExtract.Checked Then
      _generator.CreditorName = tbCreditorName.Text
    End If
    _generator.ShowComments = cbShowComments.Checked
    ' The fixed id picks the document type for the footer and for GetSaveFileName's Case Else
    ' branch.
    ShowDocument(ConvertLongToGuid(206), _generator)
  End Sub

  Private Sub ShowDocumentOutOfRegistry()
    Dim nameExtract As String = If(cbRegistryExtract.Checked, tbCreditorName.Tag.ToString, String.Empty)
    Dim OuterRegistryHolder As String = If(cbOldRegistryHolder.Checked, txtOldRegistryHolder.Text, Nothing)

    Dim format As OutOfRegistryGenerator.CreditorOutOfRegistryFormat = If(cbRegistryExtract.Checked, OutOfRegistryGenerator.CreditorOutOfRegistryFormat.Extract, OutOfRegistryGenerator.CreditorOutOfRegistryFormat.New)
    ' Same inputs as the by-queues document but without the date and null arguments that
    ' RegistryGenerator takes.
    Dim _generator As New OutOfRegistryGenerator(_mgrProcID, format, SelectedDates, OuterRegistryHolder, SelectedOption, nameExtract, ProcedureTypeName, cbCheckSignCountForPercent.Checked)
    If cbRegistryExtract.Checked Then
      _generator.CreditorName = tbCreditorName.Text
    End If
    _generator.ShowComments = cbShowComments.Checked
    ShowDocument(ConvertLongToGuid(449), _generator)
  End Sub

    Private Sub ShowPriorLiquidationQuotaDocument()
        Dim nameExtract As String = If(cbRegistryExtract.Checked, tbCreditorName.Tag.ToString, String.Empty)
        Dim outerRegistryHolder As String = If(cbOldRegistryHolder.Checked, txtOldRegistryHolder.Text, Nothing)
        ' This section chooses its template id from settings here, while the other two pick a
        ' format enum.
        Dim templateId As Guid = If(cbRegistryExtract.Checked, Common.Settings.PRIOR_LIQUIDATION_QUOTA_REGISTRY_EXTRACT, Common.Settings.PRIOR_LIQUIDATION_QUOTA_REGISTRY)

        Dim generator = New PriorLiquidationQuotaRegistryGenerator(_mgrProcID, SelectedDates, outerRegistryHolder,
                                                                   SelectedOption, nameExtract, templateId, "", cbCheckSignCountForPercent.Checked)
        If cbRegistryExtract.Checked Then
            generator.CreditorName = tbCreditorName.Text
        End If
        generator.ShowComments = cbShowComments.Checked
        ShowDocument(ConvertLongToGuid(482), generator)
    End Sub

#Region "Ãåíåðàöèÿ äîêóìåíòà"
    ''' <summary>
    ''' Runs a three-step progress bar. Footer generation and the Word file path come first, and a
    ''' failure there closes the bar and rethrows to btnOk_Click. Then comes optional PDF
    ''' conversion, and finally saving, opening and logging.
    ''' </summary>
    Private Sub ShowDocument(ByVal guidDoc As Guid, ByVal generator As BaseGenerator)
        Dim progressCount As Int32 = 3
        Dim pb = New FormProgressBar(progressCount)
    pb.Show(Me)
    Dim byWordFilePath As String
    Try
      pb.MakeStep()

      ' Writes the footer for this document type into the generator's support folder before the
      ' Word document is read, using the first selected date and the signature option.
      GenerationBO.GenerateFooter(guidDoc, _procTypeID, _mgrID, _arbitID, _deptorID, generator.SupportFolderName, False, SelectedDates(0),
                     True, cbAddManagerSign.Checked)
      byWordFilePath = generator.OutputWordDocument
    Catch
      pb.Close()
      Throw
    End Try
    ' fileFormat also feeds the save dialog's extension and filter, so it must match the file
    ' actually produced.
    Dim fileFormat As String = "doc"
    pb.MakeStep()

    If rbtnPdf.Checked Then
      fileFormat = "pdf"
      Dim pdfDocFilePath = System.IO.Path.ChangeExtension(byWordFilePath, fileFormat)
      ' If conversion fails the bar is closed and the method returns quietly: nothing is opened or
      ' logged.
      If Not ComBO.TryConvertDocToPdf(byWordFilePath, pdfDocFilePath) Then
        pb.Close()
        Exit Sub
      End If
      byWordFilePath = pdfDocFilePath
    End If
    pb.MakeStep()
    If pb IsNot Nothing Then
      pb.Close()
    End If
    pb = Nothing

    Dim saveFilePath As String
    ' Copying to storage asks for a path in a save dialog. A cancel gives an empty path, which
    ' SaveDocToStoarage rejects, so saveFilePath becomes empty.
    If cbCopyToStorage.Checked Then
      saveFilePath = GetSaveFilePath(GetSaveFileName(guidDoc), StorageFolderPath, fileFormat)
      If Not SaveDocToStoarage(byWordFilePath, saveFilePath) Then
        saveFilePath = String.Empty
      End If
    Else
      saveFilePath = byWordFilePath
    End If

    OpenFile(saveFilePath)
    ' An empty path means no file was saved, so nothing is logged.
    If String.IsNullOrEmpty(saveFilePath) Then Exit Sub

    Dim fileName = (New System.IO.FileInfo(saveFilePath)).Name
    Dim actionCode = ActionType.GenerateDocument
    Dim sectionCode = SectionType.Documents

    AddInfoToLogAboutGenerationDocument(_procTypeID, _procID, fileName, saveFilePath, Nothing, actionCode, sectionCode, "Document")
  End Sub

  ''' <summary>
  ''' Returns False on an empty path, a missing source file or a failed copy, warning the user in
  ''' the last two cases; an existing target is overwritten.
  ''' </summary>
  Private Function SaveDocToStoarage(ByVal sourceFilePath As String, ByVal destinationFilePath As String) As Boolean
    If String.IsNullOrEmpty(sourceFilePath) _
        OrElse String.IsNullOrEmpty(destinationFilePath) Then Return False
        If Not IO.File.Exists(sourceFilePath) Then
            Alert.Warning(Nothing, "Не удалось найти исходный файл.")
            Return False
        End If

    Try
      IO.File.Copy(sourceFilePath, destinationFilePath, True)
    Catch ex As IO.PathTooLongException
          Alert.Warning(Nothing, "Не удается скопировать документ." & ControlChars.NewLine & "Указано неправильное или слишком длинное имя файла. Задайте другое имя.")
      Return False
    Catch ex As Exception
          Alert.Warning(Nothing, "Ошибка при сохранении файла." & ControlChars.NewLine & "Возможно перезаписываемый файл используется другим приложением.")
      Return False
    End Try
    Return True
  End Function

    Private ReadOnly Property StorageFolderPath() As String
        Get
            ' The folder path is fetched once and cached; note the argument order used here for
            ' the ids.
            If String.IsNullOrEmpty(managerSupportFolderPath) Then managerSupportFolderPath = FileStorageBO.GetProcedureFolderPath(_mgrID, _deptorID, _arbitID, Nothing)
            Dim result = IO.Path.Combine(managerSupportFolderPath, "Реестр кредиторов")
            ' Creates the registry subfolder if it is missing, so the save dialog can start there.
            If (Not IO.Directory.Exists(result)) Then IO.Directory.CreateDirectory(result)
            Return result
        End Get
    End Property

  ''' <summary>
  ''' Picks the file name prefix by document type and extract mode, then appends today's short date.
  ''' Example: id 449 with extract checked gives "Выписка_За_РТК_" plus the date plus ".doc";
  ''' GetSaveFilePath then swaps the extension for the chosen format.
  ''' </summary>
  Private Function GetSaveFileName(ByVal pDocTypeID As Guid) As String
    Dim fileName As String
    Select Case pDocTypeID
      Case ConvertLongToGuid(449)
            fileName = If(cbRegistryExtract.Checked, "Выписка_За_РТК_", "За_РТК_") & Date.Now.ToShortDateString & ".doc"
      Case ConvertLongToGuid(482)
            fileName = If(cbRegistryExtract.Checked, "Выписка_Перед_ЛК_", "Перед_ЛК_") & Date.Now.ToShortDateString & ".doc"
      Case Else
            fileName = If(cbRegistryExtract.Checked, "Выписка_РТК_", "РТК_") & Date.Now.ToShortDateString & ".doc"
    End Select
    Return fileName
  End Function

  Private Function GetSaveFilePath(ByVal docName As String, ByVal Optional initialDirectoryPath As String = Nothing, ByVal Optional fileFormat As String = "doc") As String
    Dim saveFileDialog1 As New SaveFileDialog() With {.DefaultExt = fileFormat, .Filter = String.Format("Файл {0} |*.{0}", fileFormat),
                                                      .FileName = System.IO.Path.ChangeExtension(docName, fileFormat)}
    If Not String.IsNullOrEmpty(initialDirectoryPath) AndAlso System.IO.Directory.Exists(initialDirectoryPath) Then
      saveFileDialog1.InitialDirectory = initialDirectoryPath
    End If
    ' Returns an empty string when the dialog is cancelled, which callers treat as "not saved".
    Return If(saveFileDialog1.ShowDialog() = DialogResult.OK, saveFileDialog1.FileName, String.Empty)
  End Function

  Private Sub OpenFile(ByVal filePath As String)
    ' Opens the file with its associated application only if it exists; an empty path does
    ' nothing.
    If Not String.IsNullOrEmpty(filePath) AndAlso System.IO.File.Exists(filePath) Then System.Diagnostics.Process.Start(filePath)
  End Sub
#End Region

#End Region

#Region "Ïðè âûáîðå êðåäèòîðà ââåðõó äîáàâëÿåòñÿ òîëüêî òåêñò ïîäïèñè  äîáàâëÿåì ïîäïèñü ê èíôîðìàöèîííîìó ïèñüìó"

  Private Sub cbRegistryExtract_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cbRegistryExtract.CheckedChanged
        btnCreditorSelect.Enabled = cbRegistryExtract.Checked
        Validate()
    End Sub

  Private Sub cbOldRegistryHolder_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cbOldRegistryHolder.CheckedChanged
        txtOldRegistryHolder.Enabled = cbOldRegistryHolder.Checked
        Validate()
    End Sub

  ''' <summary>
  ''' Keeps cbQueueAll in sync with the section boxes. Click is used rather than CheckedChanged
  ''' because setting Checked in code does not raise Click, so the master's assignments do not
  ''' trigger this handler again.
  ''' </summary>
  Private Sub cbQueues_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cbQueueAll.Click, cbQueue1.Click, cbQueue2.Click, cbQueue3.Click, cbOutOfRegistry.Click, cbQueueB.Click, cbPriorLiquidationQuota.Click
    If sender Is cbQueueAll Then
      cbQueue1.Checked = cbQueueAll.Checked
      cbQueue2.Checked = cbQueueAll.Checked
      cbQueue3.Checked = cbQueueAll.Checked
      cbOutOfRegistry.Checked = cbQueueAll.Checked
            cbPriorLiquidationQuota.Checked = cbQueueAll.Checked
            ' cbQueueB follows the master only when the flag is set, so an unusable B queue stays
            ' as it is.
            If _isPriorLiquidationQuotaActive Then
                cbQueueB.Checked = cbQueueAll.Checked
            End If
        Else
            ' The master is checked only when every section is checked; cbQueueB is left out of
            ' the test when the flag is off.
            cbQueueAll.Checked = cbQueue1.Checked AndAlso cbQueue2.Checked AndAlso cbQueue3.Checked AndAlso cbOutOfRegistry.Checked _
                                  AndAlso cbPriorLiquidationQuota.Checked AndAlso (Not _isPriorLiquidationQuotaActive OrElse cbQueueB.Checked)
        End If
  End Sub

  ''' <summary>
  ''' Runs on code-driven changes too, so toggling cbQueueAll revalidates after each box it sets.
  ''' </summary>
  Private Sub cbQueues_CheckedChanged(ByVal sender As System.Windows.Forms.CheckBox, ByVal e As System.EventArgs) Handles cbQueue1.CheckedChanged, cbQueue2.CheckedChanged, cbQueue3.CheckedChanged, cbOutOfRegistry.CheckedChanged, cbQueueB.CheckedChanged, cbPriorLiquidationQuota.CheckedChanged
      Validate()
  End Sub

  Private Sub btnOpensCreditorRegistry_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCreditorSelect.Click
    Dim _dH As New UIBase.Lookup.StandartLookup.FormLookup(New UIBase.Lookup.LookupSettings("Выбор кредитора", New UIBase.Lookup.LookupFilter() {UIBase.Lookup.LFilters.CreditorsInclude}, UIBase.Lookup.TypeLookup.Lookup))
    ' The name is filled only after a confirmed selection; the contact id kept in Tag is what the
    ' Show methods pass as the name argument.
    If _dH.ShowDialog(Me) = DialogResult.OK AndAlso _dH.MyState.IsSelected Then
      Dim creditor As ContactDS.ContactRow = DirectCast(_dH.MyState.SelectItem, ContactDS.ContactRow)
      tbCreditorName.Text = creditor.ContactFullName
      tbCreditorName.Tag = creditor.contact_id
    End If
  End Sub

#End Region

End Class
End Namespace
