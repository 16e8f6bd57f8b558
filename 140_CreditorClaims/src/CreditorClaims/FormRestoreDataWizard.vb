' Runs a two-page wizard that restores data from a backup file. The first page takes and checks
' the file path, and the second starts a BackupWorker on its own thread and shows its progress.
' The worker's Change events drive PrintProgress, the progress bar and the buttons, and the form
' closes itself once the worker reports the end or a cancel. The enabled state of btnCancel acts
' as the lock that keeps the form open while the restore runs, and while FAnalysis is set a close
' request becomes a cancel request. The scheduler task TaskExistsDB is switched off in the
' constructor and switched back on only after the form has closed.
Namespace CreditorClaims
Public Class FormRestoreDataWizard

#Region "Переменные"

    ''' <summary>
    ''' Worker for the current restore. It is created when page 1 is shown and cleared on end or
    ''' cancel, so a non-Nothing value tells FormClosing_local to request a cancel instead of
    ''' closing.
    ''' </summary>
    Private FAnalysis As BackupWorker
    ''' <summary>
    ''' Receives the worker's last exception when an ErrorProcess event arrives.
    ''' </summary>
    Private FException As Exception

#End Region

#Region "Поля"

    'Отображаемая страница
    Protected _currentStep As Integer = 0
    ''' <summary>
    ''' Page panels in page order, filled in Load. ShowPage uses the same index into this list and
    ''' into both string arrays, so each panel needs a title and a description at its position.
    ''' </summary>
    Protected _stepPanels As New ArrayList
    Protected _stepTitles As String() = {"Восстановление данных из резервной копии", "Процесс восстановления данных из резервной копии"}
    Protected _stepDescriptions As String() = {"Укажите файл с резервной копией.", "Подождите, пока идет восстановление."}

#End Region

#Region "Конструктор"
    Public Sub New()
        MyBase.New()

        'Установка возможности восстановления данных отключена, при любом открытии настроек
        TaskScheduler.Instance.TaskExistsDB.IsActive = False

        Me.InitializeComponent()

        ' Reports the form's caption as the screen name.
        OBVEVO.Analytics.GoogleAnalytics.Instance.SendScreen(Me.Text)

    End Sub

    ''' <summary>
    ''' Only pnlPage1 and pnlPage3 are registered, so the wizard has exactly two pages, 0 and 1. The
    ''' page must be shown after the list is filled, because ShowPage indexes into it.
    ''' </summary>
    Private Sub FormExpressSearch_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        _stepPanels.Add(Me.pnlPage1)
        _stepPanels.Add(Me.pnlPage3)

        Dim Str As String = OBVEVO.Data.BO.SystemBO.GetSystemTableValue("PATHBACKUP", Nothing)
        ' The stored path is used only if it names an existing file. Otherwise the desktop folder
        ' with a trailing backslash is used, which Button1_Click then finds as an existing
        ' directory to open the dialog in.
        If Not String.IsNullOrEmpty(Str) AndAlso IO.File.Exists(Str) Then
            TextBoxPathZip.Text = Str
        Else
            TextBoxPathZip.Text = Environment.GetFolderPath(Environment.SpecialFolder.Desktop) & "\"
        End If

        ' On PostgreSQL the separate restore row is hidden and row 4 is moved to top 132. For this
        ' connection type PrintProgress reports step 3 on row 4.
        If OBVEVO.Data.DB.GetConnectionType(OBVEVO.Data.DB.g_Connection) = OBVEVO.Data.DB.DBConnectionType.PostgreSQL Then
            PictureBox4.Top = 132
            LabelStep4.Top = 132
            pbPGRestoreStep.Visible = False
            lblPGRestoreStep.Visible = False
        End If


        ShowPage(0)
    End Sub

#End Region

#Region "События"

    ''' <summary>
    ''' Closing is refused whenever Cancel is disabled, which ShowPage does on the last page and
    ''' FAnalysis_Change does while the worker runs.
    ''' </summary>
    Private Sub FormClosing_local(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' Не даем возможность закрыть форму если запущен процесс 
        e.Cancel = Not btnCancel.Enabled

        ' While a worker exists, the close is refused and a cancel is requested instead. The form
        ' closes later from FAnalysis_Change, after the worker reports CancelProcess or EndProcess
        ' and FAnalysis has been cleared.
        If Not e.Cancel And FAnalysis IsNot Nothing Then
            FAnalysis.RequestCancel()
            e.Cancel = True
        End If

        ' Only a close on the last page returns OK. The cancel path sets _currentStep to -1 first,
        ' so it returns no OK.
        If _currentStep = _stepPanels.Count - 1 Then
            DialogResult = Windows.Forms.DialogResult.OK
        End If

    End Sub
#End Region

#Region "Свойства"

    'отображение страницы по номеру
    Private Sub ShowPage(ByVal Number As Integer)
        Dim Page As Windows.Forms.Panel

        'Скрыть все страницы
        For Each Page In _stepPanels
            Page.Visible = False
            Page.Enabled = False
        Next

        'Показать нужную
        Page = CType(_stepPanels(Number), Windows.Forms.Panel)
        Page.Visible = True
        Page.Enabled = True
        lblStepDesc.Text = _stepTitles(Number)
        lblStepSubDesc.Text = _stepDescriptions(Number)

        _currentStep = Number

        ' With two pages, page 0 gets Next "Далее", Cancel on and Back off. Page 1 gets Next
        ' "Закрыть" with both Cancel and Back off, which also blocks closing until the worker
        ' re-enables Cancel.
        btnNext.Enabled = True
        btnNext.Text = CType(IIf(Number = (_stepPanels.Count - 1), "&Закрыть", "&Далее >"), String)
        btnCancel.Enabled = (Number < (_stepPanels.Count - 1))
        btnBack.Enabled = (btnCancel.Enabled AndAlso (Number > 0))

    End Sub

    'Кнопки управления
    Private Sub btnNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNext.Click
        Dim ToPage As Integer = 0

        Try
            Me.Cursor = Cursors.WaitCursor
            ' The target page is computed before the checks. Any failed check exits without
            ' changing the page, and Finally still restores the cursor.
            ToPage = _currentStep + 1

            Try
                Select Case _currentStep
                    Case 0
                        'проверки
                        If TextBoxPathZip.Text.Trim.Length = 0 Then
                            OBVEVO.Common.Alert.Warning(Me, "Укажите имя файла резервной копии.")
                            Exit Sub
                        End If
                        ' The trimmed text must name an existing file. A folder path such as the
                        ' default desktop one fails here.
                        If Not IO.File.Exists(TextBoxPathZip.Text.Trim) Then
                            OBVEVO.Common.Alert.Warning(Me, "Не найден файл резервной копии.")
                            Exit Sub
                        End If
                        'стираем пунктик про удаление данных
                        If CheckBoxDelete.Checked = False Then
                            LabelStep2.Text = "Сохранение текущих данных"
                        End If
                    ' On the last page Next works as the close button, so the close still passes
                    ' through FormClosing_local.
                    Case 1
                        'закрываем форму
                        Close()
                        Exit Sub
                End Select
            Catch ex As Exception
                OBVEVO.Common.Alert.Warning(Me, ex.Message)
                Exit Sub
            End Try

            'собственно Переходим
            ShowPage(ToPage)

            Try
                ' The page is switched before the worker starts, so progress events reach the
                ' visible progress page. The handler is attached before Start so that no Change
                ' event is missed.
                Select Case _currentStep
                    Case 1
                        'запускаем шаги
                        FAnalysis = New BackupWorker(chbDocumentBackup.Checked, CheckBoxDelete.Checked, TextBoxPathZip.Text.Trim)
                        AddHandler FAnalysis.Change, AddressOf FAnalysis_Change
                        FAnalysis._restoreThread.Start()
                End Select
            Catch ex As Exception
                OBVEVO.Common.Alert.Warning(Me, ex.Message)
                Exit Sub
            End Try

        Finally
            Me.Cursor = Cursors.Default
        End Try

    End Sub

    Private Sub btnBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBack.Click
        If _currentStep > 0 Then
            btnNext.Enabled = True
            ShowPage(_currentStep - 1)
        End If
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Picks the dialog's start folder. A rooted directory path is used as is, and a rooted
        ' file path gives its parent folder. Relative or empty text leaves the dialog's own
        ' folder.
        If IO.Path.IsPathRooted(TextBoxPathZip.Text) Then
            If IO.Directory.Exists(TextBoxPathZip.Text) Then
                OpenZipFileDialog.InitialDirectory = TextBoxPathZip.Text
            Else
                OpenZipFileDialog.InitialDirectory = IO.Path.GetDirectoryName(TextBoxPathZip.Text)
            End If
        End If

        If OpenZipFileDialog.ShowDialog = Windows.Forms.DialogResult.OK Then
            TextBoxPathZip.Text = OpenZipFileDialog.FileName
        End If
    End Sub

    '===================================================

    Private Sub FAnalysis_Change(ByVal sender As System.Object, ByVal e As ProcessStateEventArgs)
        ' Step rows are updated before the progress values are clamped.
        PrintProgress(e.SelectedIndex, e.State)

        ' Keeps 0 ≤ Progress ≤ Position. For example, Position 10 with Progress 15 gives Value 10,
        ' and Position -2 with Progress 3 gives 0 and 0. Maximum is set before Value so that the
        ' value fits the new range.
        If e.Position < 0 Then e.Position = 0
        If e.Progress < 0 Then e.Progress = 0
        If e.Position < e.Progress Then e.Progress = e.Position
        Me.ProgressBar.Maximum = e.Position
        Me.ProgressBar.Value = e.Progress
        Me.LabelInfo.Text = e.Message

        ' Next stays off during the run. Cancel follows the worker's IsCancelled flag, which also
        ' decides whether FormClosing_local lets the form close.
        Me.btnNext.Enabled = False
        btnCancel.Enabled = e.IsCancelled

        Select Case e.State
            ' If errors were logged, the log is shown modally. The worker is then cleared and
            ' Cancel re-enabled before Close, so closing passes, and because page 1 is the last
            ' page the result is OK.
            Case ProcessState.EndProcess
                Me.ProgressBar.Visible = False
                If Me.FAnalysis._hasError Then
                    Dim ff As New OBVEVO.Common.FormViewLog("Восстановление из резервной копии", Me.FAnalysis._tempFilePath, False)
                    ff.ShowDialog()
                End If
                Me.FAnalysis = Nothing
                Me.btnNext.Enabled = True
                Me.btnCancel.Enabled = True
                Me.Close()
            Case ProcessState.CancelProcess
                Me._currentStep = -1
                Me.FAnalysis = Nothing
                Me.Close()
            ' On error the form stays open and FAnalysis is kept, so later close attempts still
            ' turn into cancel requests.
            Case ProcessState.ErrorProcess
                Me.FException = Me.FAnalysis._lastException
                If Me.FAnalysis._hasError Then
                    Dim ff As New OBVEVO.Common.FormViewLog("Восстановление из резервной копии", Me.FAnalysis._tempFilePath, False)
                    ff.ShowDialog()
                End If
        End Select

        ' Forces a repaint so the new state shows at once.
        Me.Update()
    End Sub

    ''' <summary>
    ''' Each step index bolds its own row and sets its icon. From index 1 on, it also sets the
    ''' previous row back to a regular font with image 1. Errors use image 2 and red text, and
    ''' cancel events change nothing.
    ''' </summary>
    Private Sub PrintProgress(ByVal stepIndex As Integer, ByVal state As ProcessState)
        If state = ProcessState.CancelProcess Then Return
        'Пересчитать 
        Select Case stepIndex
            Case 0
                LabelStep1.Font = New Drawing.Font(LabelStep1.Font, FontStyle.Bold)
                If state = ProcessState.ErrorProcess Then
                    PictureBox1.Image = ImageList1.Images(2)
                    LabelStep1.ForeColor = Drawing.Color.Red
                Else
                    PictureBox1.Image = ImageList1.Images(0)
                End If
            Case 1
                LabelStep1.Font = New Drawing.Font(LabelStep1.Font, FontStyle.Regular)
                PictureBox1.Image = ImageList1.Images(1)
                LabelStep2.Font = New Drawing.Font(LabelStep2.Font, FontStyle.Bold)
                If state = ProcessState.ErrorProcess Then
                    PictureBox2.Image = ImageList1.Images(2)
                    LabelStep2.ForeColor = Drawing.Color.Red
                Else
                    PictureBox2.Image = ImageList1.Images(0)
                End If
            Case 2
                LabelStep2.Font = New Drawing.Font(LabelStep2.Font, FontStyle.Regular)
                PictureBox2.Image = ImageList1.Images(1)
                LabelStep3.Font = New Drawing.Font(LabelStep3.Font, FontStyle.Bold)
                If state = ProcessState.ErrorProcess Then
                    PictureBox3.Image = ImageList1.Images(2)
                    LabelStep3.ForeColor = Drawing.Color.Red
                Else
                    PictureBox3.Image = ImageList1.Images(0)
                End If
            Case 3
                Dim lbl As Label = Nothing
                Dim pb As PictureBox = Nothing
                ' Step 3 uses row 4 on PostgreSQL, where the separate restore row is hidden, and
                ' the restore row otherwise.
                If OBVEVO.Data.DB.GetConnectionType(OBVEVO.Data.DB.g_Connection) = OBVEVO.Data.DB.DBConnectionType.PostgreSQL Then
                    lbl = LabelStep4
                    pb = PictureBox4
                Else
                    lbl = lblPGRestoreStep
                    pb = pbPGRestoreStep
                End If

                LabelStep3.Font = New Drawing.Font(LabelStep3.Font, FontStyle.Regular)
                PictureBox3.Image = ImageList1.Images(1)
                lbl.Font = New Drawing.Font(lbl.Font, FontStyle.Bold)

                Select Case state
                    Case ProcessState.ErrorProcess
                        pb.Image = ImageList1.Images(2)
                        lbl.ForeColor = Drawing.Color.Red
                    Case ProcessState.WarningProcess
                        pb.Image = ImageList1.Images(3)
                        lbl.ForeColor = Drawing.Color.Red
                    ' In rows 3 and 4 only StartProcess sets image 0, so other states such as
                    ' EndProcess leave the icon as it was.
                    Case ProcessState.StartProcess
                        pb.Image = ImageList1.Images(0)
                End Select

            Case 4
                ' Step 4 closes off the restore row even on PostgreSQL, where that row is hidden.
                lblPGRestoreStep.Font = New Drawing.Font(lblPGRestoreStep.Font, FontStyle.Regular)
                pbPGRestoreStep.Image = ImageList1.Images(1)

                LabelStep4.Font = New Drawing.Font(LabelStep4.Font, FontStyle.Bold)
                Select Case state
                    Case ProcessState.ErrorProcess
                        PictureBox4.Image = ImageList1.Images(2)
                        LabelStep4.ForeColor = Drawing.Color.Red
                    Case ProcessState.WarningProcess
                        PictureBox4.Image = ImageList1.Images(3)
                        LabelStep4.ForeColor = Drawing.Color.Red
                    Case ProcessState.StartProcess
                        PictureBox4.Image = ImageList1.Images(0)
                End Select
        End Select
    End Sub

    ''' <summary>
    ''' Switches the scheduler task back on, undoing the constructor, only after the form has
    ''' actually closed.
    ''' </summary>
    Private Sub FormClosed_local(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Closed
        'Если программа закрывается то можно запускать установку возможности восстановления данных
        TaskScheduler.Instance.TaskExistsDB.IsActive = True
    End Sub
#End Region

End Class
End Namespace
