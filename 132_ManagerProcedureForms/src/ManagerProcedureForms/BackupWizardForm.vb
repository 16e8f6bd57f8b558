' Runs a two-page backup wizard: the first page picks the target archive path, and the second runs
' a BackupManager on its own thread and mirrors its progress. Load fills the page list, the step
' texts and the default path. ShowStep switches pages and sets the button states. btnNext_Click
' checks the path, advances, then creates the manager, subscribes to Change and starts its thread.
' BackupManager_Change drives the stage icons, progress bar and labels until an end or cancel
' stage closes the form, and any recorded error is shown only after the form has closed.
Imports System.IO
Imports OBVEVO.Common
Imports OBVEVO.Data.BO


Namespace ManagerProcedureForms
    Public Class BackupWizardForm

        ''' <summary>
        ''' Non-Nothing only while a backup is running; the Closing handler uses this to decide
        ''' between asking the manager to cancel and letting the form close.
        ''' </summary>
        Private _backupManager As BackupManager
        ''' <summary>
        ''' Filled from LastException on an ErrorProcess stage and reported by the Closed handler,
        ''' so the error box appears once the wizard is gone.
        ''' </summary>
        Private _backupException As Exception 'а вдруг при закрытии появилась ошибка

        ''' <summary>
        ''' Restore mode locks both backup checkboxes, changes the step titles and switches
        ''' NameBackup to the timestamped .amb form.
        ''' </summary>
        Private _isBeforeRestore As Boolean

#Region "Constructors"

        Sub New(Optional ByVal isBeforeRestore As Boolean = False)
            MyBase.New()

            'This call is required by the Windows Form Designer.
            InitializeComponent()

            'Add any initialization after the InitializeComponent() call.
            _isBeforeRestore = isBeforeRestore
            OBVEVO.Analytics.GoogleAnalytics.Instance().SendScreen(Me.Text)
        End Sub

#End Region 'Constructors

#Region "Members"

        Protected _currentStep As Integer = 0
        ''' <summary>
        ''' Wizard panels in step order; an index here equals _currentStep, and the last index is
        ''' the step whose button closes the wizard.
        ''' </summary>
        Protected _pageList As New ArrayList

        ''' <summary>
        ''' Parallel to _pageList: ShowStep reads entry i for page i, so both arrays need at least
        ''' as many items as _pageList.
        ''' </summary>
        Protected _stepTitles As String()
        Protected _stepDescriptions As String()

#End Region 'Members

#Region "Event handlers"

        ''' <summary>
        ''' Инициализация формы, инициализация массива страниц мастера
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Private Sub BackupWizardForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
            ' Only two panels are registered, so step 0 chooses the path and step 1 runs the
            ' backup.
            _pageList.Add(pnlPage1)
            _pageList.Add(pnlPage3)

            InitializeStepTexts()

            If _isBeforeRestore Then
                Me.chbDatabaseBackup.Enabled = False
                Me.chbDocumentBackup.Enabled = False
            End If

            ' The desktop is the fallback target; it is replaced below only when the stored path
            ' is usable.
            TextBoxPathZip.Text = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Desktop), NameBackup)

            ' Only the directory of the stored PATHBACKUP value is reused, combined with a fresh
            ' NameBackup, and only if it is rooted and still exists.
            Dim backupPath As String = SystemBO.GetSystemTableValue("PATHBACKUP", Nothing)
            If Not String.IsNullOrEmpty(backupPath) AndAlso Path.IsPathRooted(backupPath) Then
                Dim directoryName As String = Path.GetDirectoryName(backupPath)
                If (Directory.Exists(directoryName)) Then
                    TextBoxPathZip.Text = Path.Combine(directoryName, NameBackup)
                End If
            End If

            ' Must follow InitializeStepTexts, because ShowStep indexes _stepTitles and
            ' _stepDescriptions.
            Me.ShowStep(0)
        End Sub

        Private Sub InitializeStepTexts()
            Dim textIsRestore As String = If(_isBeforeRestore, "Создать резервную копию текущих данных перед их заменой", "Создание резервной копии")
            Dim textIsCloseApp As String = If(_isBeforeRestore, "Путь до резервной копии", "Укажите путь до резервной копии")
            _stepTitles = New String() {textIsRestore, "Процесс создания резервной копии"}
            _stepDescriptions = New String() {textIsCloseApp, "Подождите, пока идет резервное копирование."}
        End Sub

        ''' <summary>
        ''' Позволяет или не позволяет закрыть мастер
        ''' e.Cancel = false - разрешаем, True - запрещаем
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Private Sub BackupWizardForm_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
            ' A close is refused while Cancel is disabled, that is on the last page or while a
            ' running backup reports not Completed.
            e.Cancel = Not btnCancel.Enabled
            ' While a backup runs, a close only asks the manager to confirm cancellation and keeps
            ' the form open; the real close comes later from BackupManager_Change after it clears
            ' _backupManager.
            If Not e.Cancel And _backupManager IsNot Nothing Then
                _backupManager.ConfirmCancel()
                e.Cancel = True
            End If

            'при закрытии всего мастера закрываем его
            If _currentStep = _pageList.Count - 1 Then
                DialogResult = DialogResult.OK
            End If
        End Sub

        ''' <summary>
        ''' With two pages, step 0 shows "Далее" with Cancel enabled and Back disabled (index 0);
        ''' step 1 shows "Закрыть" with both Cancel and Back disabled.
        ''' </summary>
        Private Sub ShowStep(ByVal stepIndex As Integer)
            'скрываем все панели contentPanels
            For Each panel As Panel In _pageList
                panel.Visible = False
                panel.Enabled = False
            Next

            ' Показываем панель
            Dim numPage As Panel = CType(_pageList.Item(stepIndex), Panel)
            numPage.Visible = True
            numPage.Enabled = True
            lblStepDesc.Text = _stepTitles(stepIndex)
            lblStepSubDesc.Text = _stepDescriptions(stepIndex)

            _currentStep = stepIndex

            'первая кнопка всегда активна
            btnNext.Enabled = True
            btnNext.Text = CStr(IIf(stepIndex = (_pageList.Count - 1), "&Закрыть", "&Далее >"))
            btnCancel.Enabled = stepIndex < _pageList.Count - 1
            btnBack.Enabled = btnCancel.Enabled AndAlso stepIndex > 0
        End Sub

        ''' <summary>
        ''' Нажатие на кнопку "Далее"
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Private Sub btnNext_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnNext.Click
            Try
                Me.Cursor = Cursors.WaitCursor
                Dim nextStep As Integer = _currentStep + 1
                Try
                    ' This first Select checks the page being left: page 0 needs a non-blank path,
                    ' and page 1, the last page, closes instead of advancing.
                    Select Case _currentStep
                        Case 0
                            If (TextBoxPathZip.Text.Trim().Length = 0) Then
                                Alert.Warning(Me, "Укажите имя файла резервной копии.")
                                Return
                            End If
                        Case 1
                            Me.Close()
                            Return
                    End Select
                Catch exception As Exception
                    Alert.Warning(Me, exception.Message)
                    Return
                End Try
                ' After ShowStep, _currentStep equals nextStep, so the second Select acts on the
                ' page just entered.
                ShowStep(nextStep)
                Try
                    Select Case _currentStep
                        Case 0
                        Case 1
                            _backupManager = New BackupManager(chbDocumentBackup.Checked, TextBoxPathZip.Text)
                            ' Subscribing before Start ensures the first Change event from the
                            ' thread is handled.
                            AddHandler _backupManager.Change, New ProcedureEventHandler(AddressOf Me.BackupManager_Change)
                            _backupManager._backupThread.Start()
                    End Select
                Catch exception As Exception
                    Alert.Warning(Me, exception.Message)
                End Try
            Finally
                Me.Cursor = Cursors.Default
            End Try
        End Sub

        Private Sub btnBack_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnBack.Click
            If _currentStep > 0 Then
                btnNext.Enabled = True
                ShowStep(_currentStep - 1)
            End If
        End Sub

        Private Sub Button1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button1.Click
            ' The dialog is seeded with a freshly built NameBackup and with the typed path itself
            ' if it is an existing folder, otherwise with its parent directory; the text box
            ' changes only on OK.
            SaveZipFileDialog.FileName = Me.NameBackup
            If Path.IsPathRooted(TextBoxPathZip.Text) Then
                If Directory.Exists(TextBoxPathZip.Text) Then
                    SaveZipFileDialog.InitialDirectory = TextBoxPathZip.Text
                Else
                    SaveZipFileDialog.InitialDirectory = Path.GetDirectoryName(TextBoxPathZip.Text)
                End If
            End If

            Dim dialogFilterResult As DialogResult = SaveZipFileDialog.ShowDialog()
            If dialogFilterResult = DialogResult.OK Then
                TextBoxPathZip.Text = SaveZipFileDialog.FileName
            End If
        End Sub


#End Region 'Event handlers

        ''' <summary>
        ''' Restore mode yields ama_bak_ plus the date as yyyyMMdd and the time as HHmmss with an
        ''' .amb extension; otherwise a .zip named with the long-form date.
        ''' </summary>
        Private ReadOnly Property NameBackup As String
            Get
                If _isBeforeRestore Then
                    Return $"ama_bak_{Now:yyyyMMdd}_{Now:HHmmss}_before_restore.amb"
                Else
                    Return "Резервная копия LORDATEC " & DateTime.Now.ToString("dd MMMM yyyy") & ".zip"
                End If
            End Get
        End Property

#Region "Other event handlers"
        ''' <summary>
        ''' The event's fields carry backup progress here: ExitCode is the stage index, StartMode
        ''' the stage, Attempts the progress maximum and Timeout the current value.
        ''' </summary>
        Private Sub BackupManager_Change(ByVal sender As Object, ByVal e As ProcessStartArgs)
            'Передаем сообщение приемнику
            UpdateStageIndicator(e.ExitCode, e.StartMode)

            'Оправляем сообщение в ProgressBar
            ProgressBar.Maximum = e.Attempts
            ' Clamps the value to the maximum before assigning it, e.g. Attempts 10 and Timeout 12
            ' gives Value 10, keeping the value within range.
            If (e.Attempts < e.Timeout) Then
                e.Timeout = e.Attempts
            End If
            ProgressBar.Value = e.Timeout

            LabelInfo.Text = e.CommandLine
            btnNext.Enabled = False
            ' Cancel, and therefore closing through the Closing handler, becomes available only
            ' when the event reports Completed.
            btnCancel.Enabled = e.Completed

            Select Case e.StartMode
                Case ProcessStage.EndProcess
                    ProgressBar.Visible = False
                    ' Clearing the manager before Close lets the Closing handler skip
                    ' ConfirmCancel and allow the close.
                    _backupManager = Nothing
                    btnNext.Enabled = True
                    Me.btnCancel.Enabled = True

                    Me.Close()

                Case ProcessStage.CancelProcess
                    _currentStep = -1
                    _backupManager = Nothing
                    Me.Close()

                Case ProcessStage.ErrorProcess
                    ' An error is only recorded here; the form stays open and the message is shown
                    ' by the Closed handler.
                    _backupException = _backupManager.LastException
            End Select
            ' Forces an immediate repaint so the progress changes appear at once.
            Me.Update()
        End Sub

        ''' <summary>
        ''' Stage 0 marks the first step as running (bold, icon 0) or failed (icon 2, red text);
        ''' stage 1 marks it done (icon 1) and the second step as running or failed; stage 2 marks
        ''' the second step done. A cancel leaves the indicators unchanged.
        ''' </summary>
        Private Sub UpdateStageIndicator(ByVal stageIndex As Integer, ByVal stage As ProcessStage)
            If stage <> ProcessStage.CancelProcess Then
                Select Case stageIndex
                    Case 0
                        PictureBox1.Image = ImageList1.Images(0)
                        Label2.Font = New System.Drawing.Font(Label2.Font, Drawing.FontStyle.Bold)
                        If stage = ProcessStage.ErrorProcess Then
                            PictureBox1.Image = ImageList1.Images(2)
                            Label2.ForeColor = System.Drawing.Color.Red
                        End If

                    Case 1
                        Label2.Font = New System.Drawing.Font(Label2.Font, Drawing.FontStyle.Regular)
                        PictureBox1.Image = ImageList1.Images(1)
                        PictureBox2.Image = ImageList1.Images(0)
                        Label3.Font = New System.Drawing.Font(Label3.Font, Drawing.FontStyle.Bold)
                        If stage = ProcessStage.ErrorProcess Then
                            PictureBox2.Image = ImageList1.Images(2)
                            Label3.ForeColor = System.Drawing.Color.Red
                        End If
                    Case 2
                        Label3.Font = New System.Drawing.Font(Label3.Font, Drawing.FontStyle.Regular)
                        PictureBox2.Image = ImageList1.Images(1)
                End Select
            End If
        End Sub


        ''' <summary>
        ''' Runs after the form has closed, so a backup error is reported without keeping the wizard
        ''' open.
        ''' </summary>
        Private Sub BackupWizardForm_Closed(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Closed
            If _backupException IsNot Nothing Then
                Alert.ShowErrorBox(_backupException, Nothing)
            End If
        End Sub
#End Region 'Control Event Handlers

    End Class

End Namespace
