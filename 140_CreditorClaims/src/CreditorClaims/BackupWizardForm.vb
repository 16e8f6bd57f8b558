' Runs a two-page wizard that takes a destination zip path and then runs a backup on a worker,
' showing its progress. Load sets a default path. ShowStep swaps the visible panel and the button
' states using _currentStep. btnNext_Click checks page 0, then creates and starts the worker.
' Worker_Change reacts to the worker's Change events by updating the progress display and closing
' the form at the end. Closing is vetoed while Cancel is disabled; while a worker exists, closing
' only requests cancellation, and any recorded error is shown after the form closes.
Namespace CreditorClaims
Public Class BackupWizardForm

    ''' <summary>
    ''' Set only when page 1 is reached, and cleared on the end or cancel event; Closing relies on
    ''' it to tell a running backup from an idle form.
    ''' </summary>
    Private _worker As BackupWorker
    Private _error As Exception

    ''' <summary>
    ''' Index into _pageList, _stepTitles and _stepDescriptions, so all three must stay the same
    ''' length; the cancel path sets it to -1.
    ''' </summary>
    Protected _currentStep As Integer = 0
    ''' <summary>
    ''' Panels in step order, filled in Load, so ShowStep cannot run before Load.
    ''' </summary>
    Protected _pageList As New ArrayList
    Protected _stepTitles As String() = New String() {"Создание резервной копии", "Процесс создания резервной копии"}
    Protected _stepDescriptions As String() = New String() {"Укажите имя файла резервной копии.", "Подождите, пока идет резервное копирование."}

    Public Sub New()
        InitializeComponent()
        OBVEVO.Analytics.GoogleAnalytics.Instance().SendScreen(Text)
    End Sub

    Private Sub BackupWizardForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me._pageList.Add(Me.pnlPage1)
        Me._pageList.Add(Me.pnlPage3)
        ' The desktop default is replaced only when PATHBACKUP is rooted and its directory exists;
        ' for example, "D:\Backups\old.zip" keeps D:\Backups but takes today's file name.
        TextBoxPathZip.Text = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Desktop), NameBackup)
        Dim pathBackup = OBVEVO.Data.BO.SystemBO.GetSystemTableValue("PATHBACKUP", Nothing)
        If Not String.IsNullOrEmpty(pathBackup) Then
            If IO.Path.IsPathRooted(pathBackup) Then
                Dim backupDirectory = IO.Path.GetDirectoryName(pathBackup)
                If IO.Directory.Exists(backupDirectory) Then
                    TextBoxPathZip.Text = IO.Path.Combine(backupDirectory, NameBackup)
                End If
            End If
        End If
        Me.ShowStep(0)
    End Sub
    Private Sub BackupWizardForm_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        'Если нельзя отменить процесс - отменяем закрытие окна
        e.Cancel = Not Me.btnCancel.Enabled
        'Если уже запущен процесс создания бэкапа - останавливаем его
        If Not e.Cancel And Not _worker Is Nothing Then
            _worker.RequestCancel()
            e.Cancel = True
        End If
        ' Closing from the last page counts as success; the cancel path sets _currentStep to -1 so
        ' it does not reach here.
        If Me._currentStep = Me._pageList.Count - 1 Then
            Me.DialogResult = Windows.Forms.DialogResult.OK
        End If
    End Sub
    Private Sub ShowStep(ByVal stepIndex As Integer)
        Dim page As Windows.Forms.Panel
        For Each page In Me._pageList
            page.Visible = False
            page.Enabled = False
        Next
        Dim currentPage As Windows.Forms.Panel = CType(Me._pageList(stepIndex), Windows.Forms.Panel)
        currentPage.Visible = True
        currentPage.Enabled = True

        Me.lblStepDesc.Text = Me._stepTitles(stepIndex)
        Me.lblStepSubDesc.Text = Me._stepDescriptions(stepIndex)

        Me._currentStep = stepIndex

        Me.btnNext.Enabled = True
        ' With two pages, step 1 is the last, so there Next reads as Close and Cancel and Back are
        ' disabled.
        Me.btnNext.Text = CStr(IIf(stepIndex = Me._pageList.Count - 1, "&Закрыть", "&Далее >"))
        Me.btnCancel.Enabled = stepIndex < Me._pageList.Count - 1
        Me.btnBack.Enabled = Me.btnCancel.Enabled AndAlso stepIndex > 0
    End Sub
    Private Sub btnNext_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNext.Click
        Try
            Me.Cursor = Windows.Forms.Cursors.WaitCursor

            ' The first Select handles leaving the current page and can abort; the second handles
            ' arriving at the new one.
            Dim nextStep As Integer = Me._currentStep + 1

            Try
                Select Case Me._currentStep
                    Case 0
                        If TextBoxPathZip.Text.Trim.Length = 0 Then
                            OBVEVO.Common.Alert.Warning(Me, "Укажите имя файла резервной копии.")
                            Exit Sub
                        End If
                    Case 1
                        ' On the last page, Next simply closes the form, and Closing supplies the
                        ' OK result.
                        Me.Close()
                        Exit Sub
                End Select
            Catch exc As Exception
                OBVEVO.Common.Alert.Warning(Me, exc.Message)
                Exit Sub
            End Try

            Me.ShowStep(nextStep)

            Try
                ' ShowStep has already updated _currentStep, so case 1 here means page 1 was just
                ' entered and the backup starts.
                Select Case Me._currentStep
                    Case 0

                    Case 1
                        'Выполнение процесса создания бэкапа
                        _worker = New BackupWorker(Me.chbDocumentBackup.Checked, Me.TextBoxPathZip.Text)
                        ' The handler is attached before the thread starts, so no Change event is
                        ' raised without a listener.
                        AddHandler _worker.Change, AddressOf Me.Worker_Change
                        _worker._backupThread.Start()
                End Select
            Catch exc As Exception
                OBVEVO.Common.Alert.Warning(Me, exc.Message)
                Exit Sub
            End Try
        Finally
            Me.Cursor = Windows.Forms.Cursors.Default
        End Try

    End Sub
    Private Sub btnBack_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBack.Click
        If Me._currentStep > 0 Then
            Me.btnNext.Enabled = True
            Me.ShowStep(Me._currentStep - 1)
        End If
    End Sub

    Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click
        SaveZipFileDialog.FileName = NameBackup
        ' Only a rooted path seeds the dialog: an existing directory is used as is; otherwise the
        ' path's parent directory is used.
        If IO.Path.IsPathRooted(TextBoxPathZip.Text) Then
            If IO.Directory.Exists(TextBoxPathZip.Text) Then
                SaveZipFileDialog.InitialDirectory = TextBoxPathZip.Text
            Else
                SaveZipFileDialog.InitialDirectory = IO.Path.GetDirectoryName(TextBoxPathZip.Text)
            End If
        End If

        If SaveZipFileDialog.ShowDialog = Windows.Forms.DialogResult.OK Then
            TextBoxPathZip.Text = SaveZipFileDialog.FileName
        End If
    End Sub

    Private ReadOnly Property NameBackup() As String
        Get
            ' The date is in the name, so two backups on the same day get the same default file
            ' name.
            Return "Резервная копия LORDATEC " & DateTime.Now.ToString("dd MMMM yyyy") & ".zip"
        End Get
    End Property

    Private Sub Worker_Change(ByVal sender As Object, ByVal e As ProcessStateEventArgs)
        Me.UpdateStageIndicators(e.SelectedIndex, e.State)

        ' Maximum follows Position, and Progress is clamped to it so Value never exceeds Maximum;
        ' for example, Position 10 and Progress 12 display 10.
        Me.ProgressBar.Maximum = e.Position
        If e.Position < e.Progress Then
            e.Progress = e.Position
        End If
        Me.ProgressBar.Value = e.Progress

        Me.LabelInfo.Text = e.Message

        Me.btnNext.Enabled = False
        ' While the worker runs, Next stays off and Cancel follows the event's IsCancelled flag.
        Me.btnCancel.Enabled = e.IsCancelled

        Select Case e.State
            Case ProcessState.EndProcess
                Me.ProgressBar.Visible = False
                ' Clearing _worker and enabling Cancel lets the following Close pass through
                ' Closing. _currentStep is still 1, so the result is OK.
                Me._worker = Nothing
                Me.btnNext.Enabled = True
                Me.btnCancel.Enabled = True
                Me.Close()
            Case ProcessState.CancelProcess
                'Процесс отменен пользователем
                Me._currentStep = -1
                Me._worker = Nothing
                Me.Close()
            Case ProcessState.ErrorProcess
                ' The error is only stored here and is reported in the Closed handler.
                Me._error = Me._worker._lastException
        End Select

        Me.Update()
    End Sub

    Private Sub UpdateStageIndicators(ByVal stageIndex As Int32, ByVal state As ProcessState)
        ' Stage 0 marks the first indicator active, stage 1 marks it done and the second active,
        ' and stage 2 marks the second done. An error swaps the active image for image 2 and turns
        ' its label red, and cancellation leaves the indicators unchanged.
        If state <> ProcessState.CancelProcess Then
            Select Case stageIndex
                Case 0
                    Me.PictureBox1.Image = Me.ImageList1.Images(0)
                    Me.Label2.Font = New Drawing.Font(Me.Label2.Font, Drawing.FontStyle.Bold)
                    If state = ProcessState.ErrorProcess Then
                        Me.PictureBox1.Image = Me.ImageList1.Images(2)
                        Me.Label2.ForeColor = Color.Red
                    End If
                Case 1
                    Me.Label2.Font = New Drawing.Font(Me.Label2.Font, Drawing.FontStyle.Regular)
                    Me.PictureBox1.Image = Me.ImageList1.Images(1)
                    Me.PictureBox2.Image = Me.ImageList1.Images(0)
                    Me.Label3.Font = New Drawing.Font(Me.Label3.Font, Drawing.FontStyle.Bold)
                    If state = ProcessState.ErrorProcess Then
                        Me.PictureBox2.Image = Me.ImageList1.Images(2)
                        Me.Label3.ForeColor = Color.Red
                    End If
                Case 2
                    Me.Label3.Font = New Drawing.Font(Me.Label3.Font, Drawing.FontStyle.Regular)
                    Me.PictureBox2.Image = Me.ImageList1.Images(1)
            End Select
        End If
    End Sub
    Private Sub BackupWizardForm_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        ' The error is shown only after the wizard window is gone, so it does not block the
        ' closing sequence.
        If Me._error IsNot Nothing Then
            OBVEVO.Common.Alert.ShowErrorBox(Me._error)
        End If
    End Sub
End Class
End Namespace
