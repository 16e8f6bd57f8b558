' Runs a two-step wizard that imports a procedure from an exported file. Loading the form first
' opens a file dialog, and it keeps reopening that dialog until the chosen file passes the format
' and version checks or the user cancels, which closes the form. When a file is chosen, its
' top-level sections are scanned so that checkboxes for sections the file lacks are disabled. Next
' swaps the checkbox panel for the progress panel, builds an ImportProcedure from the checkbox
' choices and starts it. Progress events then drive the bar, and the Cancel button's caption tells
' the closing handler whether a running import must be cancelled.
Imports OBVEVO.Common
Imports OBVEVO.Common.CS
Imports OBVEVO.UIBase.Lookup
Imports OBVEVO.Interop.Controllers

Namespace OBVEVO.Interop
Public Class FormImportProcedure

    ''' <summary>
    ''' Compared with the version read from the file, either for an exact match or, when support is
    ''' active, by CheckVersionCurrent.
    ''' </summary>
    Private _version As String
    Private _managerID As Guid
    Private _debtorId As Guid
    ''' <summary>
    ''' Passed unchanged into the ImportProcedure that is built when Next is clicked.
    ''' </summary>
    Private _user As Global.GARTARO.Domain.User
    Private _nameManager As String = String.Empty
    ''' <summary>
    ''' Only shown in the warning about preview versions; the preview check itself uses _versionDB.
    ''' </summary>
    Private _versionApp As Version
    Private _versionDB As Version
    ''' <summary>
    ''' Stays Nothing until Next starts an import, and is reset after a cancel on close; the
    ''' progress handler and closing handler both test it for Nothing.
    ''' </summary>
    Public ImportProcedure As ImportProcedure = Nothing
    Private _exception As Exception = Nothing


    ''' <summary>
    ''' Supplies the support status and the per-manager debtor limit, and shows the warnings, so the
    ''' form makes none of these decisions itself.
    ''' </summary>
    Private ReadOnly managerFormImportProcedure As IFormImportProcedure

    ''' <summary>
    ''' 0 while the section checkboxes are shown and 1 once the import has started; it indexes
    ''' m_StepPanels and m_StepSubDescs.
    ''' </summary>
    Protected m_CurrentStep As Integer = 0
    Protected m_StepPanels As New ArrayList
    ''' <summary>
    ''' Only index 1 is read, as the sub-caption of the import step.
    ''' </summary>
    Protected m_StepSubDescs() As String = {"", "Сейчас идет загрузка данных по выбранной процедуре.", ""}

    Private Shared ReadOnly Logger As log4net.ILog = log4net.LogManager.GetLogger(GetType(FormImportProcedure))

    ''' <summary>
    ''' Parameterless constructor used only for designer initialisation; real callers go through the
    ''' overload below.
    ''' </summary>
    Private Sub New()
        InitializeComponent()
    End Sub


    Public Sub New(deptorID As Guid, managerID As Guid, version As String, user As Global.GARTARO.Domain.User, nameManager As String, previewVersionApp As Version, previewVersionDB As Version, formBridge As IFormImportProcedure)
        InitializeComponent()
        _user = user
        _version = version
        _debtorId = deptorID
        _managerID = managerID
        _nameManager = nameManager
        ' The properties section starts unchecked, and neither select-all nor unselect-all changes
        ' it.
        checkBoxProperties.Checked = False
        _versionApp = previewVersionApp
        _versionDB = previewVersionDB
        managerFormImportProcedure = formBridge
    End Sub


    Private Sub FormImportProcedure_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        ' The file is chosen before the panels are set up, so a cancelled dialog closes the form
        ' during Load.
        ShowImportFileDialog()

        'в лайт версиях не надо менять и нельзя
        If Common.Common.g_IsLite OrElse Common.Common.g_IsPro Then
            linkChooseManager.lnkOpen.Text = String.Empty
            linkChooseManager.lnkOpen.Enabled = False
            linkChooseManager.txtText.Text = _nameManager
        Else
            ' In the remaining editions no manager is preset, so the field is marked invalid and
            ' Next stays disabled until linkChooseManager_Selected accepts a manager.
            linkChooseManager.txtText.BackColor = Validation.ValidationContext.GetBadValueColor
            btnNext.Enabled = False
        End If

        linkChooseManager.Init(New LookupSettings("Выбор АУ", New LookupFilter() {LFilters.Managers}, TypeLookup.Lookup), True)
        ' Panel order defines the steps: index 0 holds the section checkboxes and index 1 holds
        ' the progress bar.
        m_StepPanels.Add(pnlWithCheckBox)
        m_StepPanels.Add(pnlWithProgressbar)

        Dim panel As Panel

        For Each panel In m_StepPanels
            panel.Visible = False
            panel.Enabled = False

        Next

        With CType(m_StepPanels(0), Panel)
            .Visible = True
            .Enabled = True
        End With

        m_CurrentStep = 0
    End Sub

    Private Sub ShowImportFileDialog()
        If OpenDialog.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            ' TextBoxPath was filled by OpenDialog_FileOk before ShowDialog returned OK, so it
            ' already holds the chosen path here.
            Dim file As String = TextBoxPath.Text
            If Not ExportImportProcedureController.CheckFileCorrectForImport(file) Then
                managerFormImportProcedure.ShowWarningMessageAboutFileIncorrect(Nothing)
                ' Each rejected file reopens the dialog by a nested call and then returns, so the
                ' form is left with the first file that passes, or closed if the user cancels.
                ShowImportFileDialog()
                Return
            Else
                If managerFormImportProcedure.IsSupportActive() Then
                    ' With active support the file version must pass two checks: the preview check
                    ' against the database version and the current-version check against _version.
                    ' Without support, the file version must be equal to _version.
                    If Not ExportImportProcedureController.CheckVersionPreview(_versionDB, ExportImportProcedureController.GetAMAVersionFromFile(file)) Then
                        managerFormImportProcedure.ShowWarningMessageAboutFileVersionNotPreviewVersion(_versionApp, Nothing)
                        ShowImportFileDialog()
                        Return
                    End If

                    If Not ExportImportProcedureController.CheckVersionCurrent(_version, ExportImportProcedureController.GetAMAVersionFromFile(file)) Then
                        managerFormImportProcedure.ShowWarningMessageAboutFileVersion(Nothing)
                        ShowImportFileDialog()
                        Return
                    End If
                Else
                    If Not ExportImportProcedureController.CheckVersionAreEqual(_version, ExportImportProcedureController.GetAMAVersionFromFile(file)) Then
                        managerFormImportProcedure.ShowWarningMessageAboutFileVersionNotCurrentVersion(Nothing)
                        ShowImportFileDialog()
                        Return
                    End If
                End If
            End If
        Else
            'Close Form
            Close()
        End If
    End Sub

    Private Sub btnNext_Click(sender As System.Object, e As System.EventArgs) Handles btnNext.Click
        ' The debtor limit is checked only when leaving the first step; a failure leaves the
        ' wizard on the checkbox page with its buttons unchanged.
        If m_CurrentStep = 0 Then
            If Not managerFormImportProcedure.IsValidMaxDebtorCountByManager(_managerID) Then
                managerFormImportProcedure.ShowMaxDebtorCountReachedWarning(Me)
                Exit Sub
            End If
        End If
        ' Both navigation buttons stay disabled for the rest of the import; only the progress
        ' handler re-enables Cancel when the import ends.
        btnBack.Enabled = False
        btnNext.Enabled = False
        Dim panel As Panel

        For Each panel In m_StepPanels
            panel.Visible = False
            panel.Enabled = False
        Next

        With CType(m_StepPanels(1), Panel)
            .Visible = True
            .Enabled = True
        End With
        m_CurrentStep = 1

        lblStepDesc.Text = "Импорт процедуры"
        lblSubStepDesc.Text = m_StepSubDescs(1)

        Try
            Select Case m_CurrentStep
                Case 1
                    ' The checkbox states are passed positionally, so their order must match the
                    ' parameter order of GetImportProcedureSetting.
                    Dim importProcedureSetting As ImportProcedureSetting = ExportImportProcedureController.GetImportProcedureSetting(checkBoxProperties.Checked,
                                                                             checkBoxNote.Checked, checkBoxCurrentRequest.Checked, checkBoxRegistryCreditor.Checked, checkBoxFinAnaliz.Checked,
                                                       checkBoxMassa.Checked, checkBoxIncome.Checked, checkBoxMail.Checked)
                    ImportProcedure = New ImportProcedure(_managerID, _user, TextBoxPath.Text, importProcedureSetting)
                    ' The handler is attached before Import is called so that progress and
                    ' completion events raised by Import reach the form.
                    AddHandler ImportProcedure.ProcArgs.Change, AddressOf ImportProcedure_CahngeProcArgs
                    ImportProcedure.Import()
            End Select
        Catch ex As Exception
            ' A failure to build or start the import is logged and shown, and the form stays on
            ' the progress page.
            Logger.Error(ex.Message, ex)
            Alert.Warning(Me, ex.Message)
        End Try


    End Sub


    Private Sub linkSelectAll_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles linkSelectAll.LinkClicked
        ' Only enabled boxes are changed, so sections that SectionInExportFile found missing stay
        ' disabled and unchecked.
        If checkBoxCurrentRequest.Enabled Then
            checkBoxCurrentRequest.Checked = True
        End If
        If checkBoxFinAnaliz.Enabled Then
            checkBoxFinAnaliz.Checked = True
        End If
        If checkBoxIncome.Enabled Then
            checkBoxIncome.Checked = True
        End If
        If checkBoxMassa.Enabled Then
            checkBoxMassa.Checked = True
        End If
        If checkBoxRegistryCreditor.Enabled Then
            checkBoxRegistryCreditor.Checked = True
        End If
        If checkBoxNote.Enabled Then
            checkBoxNote.Checked = True
        End If
        If checkBoxMail.Enabled Then
            checkBoxMail.Checked = True
        End If

    End Sub


    Private Sub linkUnselectAll_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles linkUnselectAll.LinkClicked
        If checkBoxCurrentRequest.Enabled Then
            checkBoxCurrentRequest.Checked = False
        End If

        If checkBoxFinAnaliz.Enabled Then
            checkBoxFinAnaliz.Checked = False
        End If

        If checkBoxIncome.Enabled Then
            checkBoxIncome.Checked = False
        End If

        If checkBoxMassa.Enabled Then
            checkBoxMassa.Checked = False
        End If

        If checkBoxRegistryCreditor.Enabled Then
            checkBoxRegistryCreditor.Checked = False
        End If
        If checkBoxNote.Enabled Then
            checkBoxNote.Checked = False
        End If

        If checkBoxMail.Enabled Then
            checkBoxMail.Checked = False
        End If

    End Sub

    ''' <summary>
    ''' Выбирает управляющего
    ''' </summary>
    Private Sub linkChooseManager_Selected(ByVal sender As UIBase.UCObjectPicker, ByVal row As DataRow) Handles linkChooseManager.Selected
        ' Only the ProPlus edition accepts a manager picked here; in other editions a selection
        ' changes neither the field nor _managerID.
        If Common.Common.g_IsProPlus Then
            Dim manager As Data.ManagerDS.ManagerRow = CType(row, Data.ManagerDS.ManagerRow)

            linkChooseManager.txtText.Text = Common.StringUtils.FullName(manager.firstname, manager.middlename, manager.lastname)
            linkChooseManager.txtText.BackColor = Color.White
            btnNext.Enabled = True
            ' Replaces the manager passed to the constructor; both the debtor-limit check and the
            ' new ImportProcedure use this ID.
            _managerID = manager.manager_id
        End If
    End Sub

    Private Sub btnBack_Click(sender As System.Object, e As System.EventArgs) Handles btnBack.Click
        ' Reuses the full file selection and validation loop, including closing the form if the
        ' dialog is cancelled.
        ShowImportFileDialog()

    End Sub

    Private Sub OpenDialog_FileOk(sender As System.Object, e As System.ComponentModel.CancelEventArgs) Handles OpenDialog.FileOk
        ' The path is stored before the scan so that ShowImportFileDialog can read it once the
        ' dialog returns OK.
        TextBoxPath.Text = OpenDialog.FileName
        Try
            SectionInExportFile(TextBoxPath.Text)
        Catch ex As System.Xml.XmlException
            ' A file that cannot be parsed is refused, and the dialog stays open for another choice.
            e.Cancel = True
        End Try
    End Sub

    ''' <summary>
    ''' Делает активными все чек боксы
    ''' </summary>
    ''' <remarks>Используется при установке нового пути на файл импорта</remarks>
    Private Sub SetAllCheckBoxActive()
        checkBoxCurrentRequest.Enabled = True
        checkBoxFinAnaliz.Enabled = True
        checkBoxIncome.Enabled = True
        checkBoxMassa.Enabled = True
        checkBoxRegistryCreditor.Enabled = True
        checkBoxNote.Enabled = True
        checkBoxMail.Enabled = True

    End Sub

    ''' <summary>
    ''' Проверка наличия разделов для импорта
    ''' </summary>
    ''' <param name="fileName"></param>
    Public Sub SectionInExportFile(fileName As String)
        ' Every box is enabled again first, so sections disabled for a previously chosen file do
        ' not carry over to this one.
        SetAllCheckBoxActive()
        Dim xmlFile As System.Xml.XmlReader
        Dim xmlSettings As New System.Xml.XmlReaderSettings()
        ' Fragment conformance lets the reader accept several top-level elements instead of
        ' requiring one root element.
        xmlSettings.ConformanceLevel =
            System.Xml.ConformanceLevel.Fragment
        xmlFile = System.Xml.XmlReader.Create(fileName, xmlSettings)
        Try
        While (xmlFile.Read())
            Select Case xmlFile.NodeType
                Case System.Xml.XmlNodeType.Element
                    ' A section counts as absent when its element carries the marker text as its
                    ' namespace URI. The element is still present in the file, so only this marker
                    ' disables the matching checkbox.
                    If xmlFile.IsStartElement("CreditorCurRegistry") Then
                        If xmlFile.NamespaceURI = "Раздел не экспортировался" Then
                            checkBoxCurrentRequest.Enabled = False
                            checkBoxCurrentRequest.Checked = False
                        End If
                    End If
                    If xmlFile.IsStartElement("CreditorRegistry") Then
                        If xmlFile.NamespaceURI = "Раздел не экспортировался" Then
                            checkBoxRegistryCreditor.Enabled = False
                            checkBoxRegistryCreditor.Checked = False
                        End If
                    End If
                    If xmlFile.IsStartElement("MonetaryTransactions") Then
                        If xmlFile.NamespaceURI = "Раздел не экспортировался" Then
                            checkBoxIncome.Checked = False
                            checkBoxIncome.Enabled = False
                        End If
                    End If
                    If xmlFile.IsStartElement("Finanaliz") Then
                        If xmlFile.NamespaceURI = "Раздел не экспортировался" Then
                            checkBoxFinAnaliz.Checked = False
                            checkBoxFinAnaliz.Enabled = False
                        End If
                    End If
                    If xmlFile.IsStartElement("BankruptcyEstate") Then
                        If xmlFile.NamespaceURI = "Раздел не экспортировался" Then
                            checkBoxMassa.Checked = False
                            checkBoxMassa.Enabled = False
                        End If
                    End If
                    If xmlFile.IsStartElement("Mails") Then
                        If xmlFile.NamespaceURI = "Раздел не экспортировался" Then
                            checkBoxMail.Checked = False
                            checkBoxMail.Enabled = False
                        End If
                    End If
            End Select
        End While
        Finally
            ' The reader is closed even when parsing fails; the XmlException then reaches
            ' OpenDialog_FileOk, and IsCheckBoxNotes is skipped.
            xmlFile.Close()
        End Try
        IsCheckBoxNotes()
    End Sub

    Public Sub IsCheckBoxNotes()
        ' Notes are disabled only when all six section boxes checked here are disabled, meaning
        ' the file carries none of those sections.
        If checkBoxIncome.Enabled = False AndAlso checkBoxCurrentRequest.Enabled = False AndAlso
            checkBoxFinAnaliz.Enabled = False AndAlso checkBoxMassa.Enabled = False AndAlso
            checkBoxRegistryCreditor.Enabled = False AndAlso checkBoxMail.Enabled = False Then

            checkBoxNote.Checked = False
            checkBoxNote.Enabled = False
        End If
    End Sub


    Private Sub FormImportProcedureDialog_FormClosing(sender As Object, e As ComponentModel.CancelEventArgs) Handles MyBase.FormClosing
        If ImportProcedure IsNot Nothing Then
            ' The progress handler sets the caption to "Закрыть" only on success or error, so any
            ' other caption means the import may still be running and must be cancelled.
            If btnCancel.Text <> "Закрыть" Then
                Try
                    ImportProcedure.ImportCancel()
                    ImportProcedure = Nothing
                Catch ex As Exception
                    Logger.Error(ex.Message, ex)
                    Alert.Warning(Me, ex.Message)
                End Try
            End If
        End If
    End Sub

    Private Sub ImportProcedure_CahngeProcArgs(sender As Object, e As Sys.ThreadProcEventArgs)

        ' Events that arrive after a cancel on close, when ImportProcedure has been cleared, are
        ' ignored.
        If ImportProcedure Is Nothing Then Exit Sub

        ' The position written back into the event args is raised to at least Count. For example,
        ' Position 3 with Count 10 becomes 10, and the bar then shows 10.
        If e.Position < e.Count Then
            e.Position = e.Count
        End If

        ' Clamped to the bar's maximum; with Maximum 100, a position of 150 shows as 100 instead
        ' of making the assignment throw.
        If e.Position <= ProgressBar.Maximum Then
            ProgressBar.Value = e.Position
        Else
            ProgressBar.Value = ProgressBar.Maximum
        End If

        ' Error and success both fill the bar and turn Cancel into an enabled Close button; any
        ' other state only moves the bar.
        Select Case e.State
            Case Sys.State.ErrorProcess
                ProgressBar.Value = ProgressBar.Maximum
                lblInfo.Text = "Импорт завершился с ошибкой"
                btnCancel.Enabled = True
                btnCancel.Text = "Закрыть"
                btnNext.Enabled = False
            Case Sys.State.EndProcess
                ProgressBar.Value = ProgressBar.Maximum
                lblInfo.Text = "Импорт успешно завершен"
                btnCancel.Text = "Закрыть"
                btnCancel.Enabled = True
                btnNext.Enabled = False

        End Select
    End Sub

End Class

End Namespace
