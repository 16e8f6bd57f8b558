' Runs a two-page wizard that restores data from a backup. The first page collects a backup file
' path and options. The second page starts a BackupManager on its own thread and shows its
' progress. Restore_Change receives the manager's Change events, maps each one to a highlighted
' stage row and a progress bar, and closes the form when the manager reports the end or a
' cancellation. Closing is blocked while the Cancel button is disabled, and a close request during
' a running restore becomes a ConfirmCancel call. A scheduler task is switched off for the form's
' lifetime and back on when it closes.
Imports OBVEVO.Common
Imports OBVEVO.Domain.Restore
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Analytics
Imports System.IO

Namespace ManagerProcedureForms
Public Class RestoreDataWizard
	Inherits System.Windows.Forms.Form

    Private ReadOnly log As log4net.ILog = log4net.LogManager.GetLogger(GetType(RestoreDataWizard))
    ''' <summary>
    ''' Set only while a restore is running; Closing and Restore_Change test it for Nothing to
    ''' decide whether a close request must first go through ConfirmCancel.
    ''' </summary>
    Private m_Restore As BackupManager
    ''' <summary>
    ''' Receives LastException from the manager when an ErrorProcess event arrives.
    ''' </summary>
    Private m_Exception As Exception

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        ' The scheduler task stays inactive until FormRestoreDataWizard_Closed sets IsActive back
        ' to True.
        CreditorClaims.TaskScheduler.Instance.TaskExistsDB.IsActive = False
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Runs after InitializeComponent so that Me.Text already holds the designer-set caption.
        GoogleAnalytics.Instance().SendScreen(Me.Text)
    End Sub

#End Region


    ''' Настройки восстановления данных из резервных копий.
    Private m_Props As New AccessRestorationProps
    ''' <summary>
    ''' Index into _stepPanels; Restore_Change sets it to -1 on cancellation so that Closing does
    ''' not treat the form as finished.
    ''' </summary>
    Protected _currentStep As Integer = 0
    Protected _stepPanels As New ArrayList
    ''' <summary>
    ''' Both text arrays are indexed in parallel with _stepPanels, so each needs one entry per
    ''' panel.
    ''' </summary>
    Protected _stepTitles() As String = {"Восстановить данные из резервной копии", "Процесс восстановления данных из резервной копии"}
    Protected _stepDescriptions() As String = {"Путь до резервной копии:", "Подождите, пока идет восстановление."}


    Private Sub FormRestoreDataWizard_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The order of these calls fixes the step indices: pnlPage1 is step 0, and pnlPage3 is
        ' step 1 and the last step.
        _stepPanels.Add(pnlPage1)
        _stepPanels.Add(pnlPage3)
		Dim s As String = SystemBO.GetSystemTableValue("PATHBACKUP", Nothing)
        ' A stored path is reused only when that file still exists; otherwise the box starts at
        ' the desktop folder with a trailing backslash, which Button1_Click then opens as a
        ' directory.
        If Not String.IsNullOrEmpty(s) AndAlso File.Exists(s) Then
            TextBoxPathZip.Text = s
        Else
            TextBoxPathZip.Text = Environment.GetFolderPath(Environment.SpecialFolder.Desktop) & "\"
		End If

		' With an Access connection the extra restore stage row is hidden, and LabelStep4 with its
		' picture are moved to top 132.
		If DB.GetConnectionType(DB.g_Connection) = DB.DBConnectionType.MSAccess Then
			Me.PictureBox4.Top = 132
			Me.LabelStep4.Top = 132
			Me.pbPGRestoreStep.Visible = False
			Me.lblPGRestoreStep.Visible = False
		End If
		GoToStep(0)
	End Sub

    Private Sub FormRestoreDataWizard_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' Closing is blocked whenever Cancel is disabled, which GoToStep does on the last page
        ' until Restore_Change enables it through e.Completed.
        e.Cancel = Not btnCancel.Enabled

        ' While a restore runs, a close only asks the manager to cancel; the form stays open until
        ' a CancelProcess or EndProcess event clears m_Restore and closes it.
        If Not e.Cancel And m_Restore IsNot Nothing Then
            m_Restore.ConfirmCancel()
            e.Cancel = True
        End If

        ' With two panels the last index is 1, so a finished restore closes with OK, while a
        ' cancelled one has _currentStep = -1 and keeps the default result.
        If Me._currentStep = Me._stepPanels.Count - 1 Then
            Me.DialogResult = DialogResult.OK
        End If
    End Sub

    ''' <summary>
    ''' Index must lie between 0 and _stepPanels.Count - 1, because it indexes the panel list and
    ''' both text arrays.
    ''' </summary>
    Private Sub GoToStep(ByVal Index As Integer)
        Dim i As Integer
        For i = 0 To _stepPanels.Count - 1
            CType(_stepPanels(i), Panel).Visible = False
            CType(_stepPanels(i), Panel).Enabled = False
        Next

        Dim p As Panel = CType(_stepPanels(Index), Panel)
        p.Visible = True
        p.Enabled = True

        lblStepDesc.Text = _stepTitles(Index)
        lblStepSubDesc.Text = _stepDescriptions(Index)

        _currentStep = Index

        btnNext.Enabled = True
        btnNext.Text = CType(IIf(Index = _stepPanels.Count - 1, "&Закрыть", "&Далее >"), String)


        ' On the last page Cancel and Back are both disabled; on page 0 Back stays off because
        ' Index is 0.
        btnCancel.Enabled = Index < _stepPanels.Count - 1
        btnBack.Enabled = btnCancel.Enabled AndAlso Index > 0
    End Sub

    ''' <summary>
    ''' Validation failures return early, and the outer Finally still restores the cursor.
    ''' </summary>
    Private Sub btnNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNext.Click
        Try
            Me.Cursor = Cursors.WaitCursor
            Dim Idx As Integer = Me._currentStep + 1
            Try
                Select Case _currentStep
                    Case 0
                        ' The path is checked again on each Next click, since the user can edit it
                        ' after Load.
                        If TextBoxPathZip.Text.Trim().Length = 0 Then
                            Alert.Warning(Me, "Укажите имя файла резервной копии.")
                            Return
                        ElseIf Not File.Exists(TextBoxPathZip.Text.Trim()) Then
                            Alert.Warning(Me, "Не найден файл резервной копии.")
                            Return
                        ElseIf Not m_Props.IsDeleteCurrentFilesInFS Then
                            ' изменяем текст шага на "Сохранение текущих данных"
                            LabelStep2.Text = "Сохранение текущих данных"
                        End If
                    ' On the last page the button reads Close, so a click just closes the form and
                    ' Closing decides the dialog result.
                    Case 1
                        Close()
                        Return
                End Select
            Catch ex As Exception
				Alert.Warning(Me, ex.Message)
                log.Error(String.Format("Произошла ошибка при восстановлении из резервной копии по пути {0}, причина ошибки: {1}", TextBoxPathZip.Text, ex.Message), ex)
                Return
            End Try

            ' The page switch happens before the manager starts, so Cancel is already disabled
            ' when the restore thread begins.
            Me.GoToStep(Idx)

            Try
                Select Case _currentStep
                    Case 1
                        ' The options come from m_Props as last chosen in RestorePropsForm, or its
                        ' initial values if the link was never used.
                        m_Restore = New BackupManager(Me.m_Props.IsCreateCurrentDataBackup, Me.m_Props.IsDeleteCurrentFilesInFS, Me.m_Props.IsSaveToFSFromReserv, TextBoxPathZip.Text)
                        ' The handler is attached before the thread starts, so no Change event
                        ' raised early in the run is missed.
                        AddHandler m_Restore.Change, AddressOf Restore_Change
                        m_Restore._restoreThread.Start()
                End Select
            Catch ex As Exception
                ' If construction or start fails, the wizard returns to page 0 with no manager, so
                ' Closing will not call ConfirmCancel.
                m_Restore = Nothing
                Me.GoToStep(Idx - 1)
				Alert.Warning(Me, ex.Message)
                log.Error(String.Format("Произошла ошибка при восстановлении из резервной копии по пути {0}, причина ошибки: {1}", TextBoxPathZip.Text, ex.Message), ex)
                Return
            End Try
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub btnBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBack.Click
        If Me._currentStep > 0 Then
            btnNext.Enabled = True
            GoToStep(_currentStep - 1)
        End If
    End Sub

    ''' <summary>
    ''' For example, "C:\Backups\data.zip" is not a directory, so the dialog opens in "C:\Backups";
    ''' a relative path leaves InitialDirectory unchanged.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Если введен путь, выводим его в диалог.
        If IO.Path.IsPathRooted(TextBoxPathZip.Text) Then
            If IO.Directory.Exists(TextBoxPathZip.Text) Then
                OpenZipFileDialog.InitialDirectory = TextBoxPathZip.Text
            Else
                OpenZipFileDialog.InitialDirectory = IO.Path.GetDirectoryName(TextBoxPathZip.Text)
            End If
        End If

        If OpenZipFileDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
            TextBoxPathZip.Text = OpenZipFileDialog.FileName
        End If
    End Sub

    ''' <summary>
    ''' e.ExitCode is used as the stage row index and e.StartMode as the stage state; Attempts and
    ''' Timeout drive the progress bar, and CommandLine becomes the status text.
    ''' </summary>
    Private Sub Restore_Change(ByVal sender As Object, ByVal e As ProcessStartArgs)
        GoToStep(e.ExitCode, e.StartMode)

        ' Clamping keeps ProgressBar.Value within 0 to Maximum. For example, Attempts = -3 and
        ' Timeout = 5 become 0 and 0, while Attempts = 10 and Timeout = 4 stay as they are.
        If e.Attempts < 0 Then
            e.Attempts = 0
        End If

        If e.Timeout < 0 Then
            e.Timeout = 0
        End If

        If e.Attempts < e.Timeout Then
            e.Timeout = e.Attempts
        End If
        'Progress Bar
        ProgressBar.Maximum = e.Attempts
        ProgressBar.Value = e.Timeout

        LabelInfo.Text = e.CommandLine

        ' Next stays disabled during the run, and Cancel, which also gates Closing, is enabled
        ' only when the event reports Completed.
        btnNext.Enabled = False
        btnCancel.Enabled = e.Completed

        Select Case e.StartMode
            ' The log viewer is shown modally before m_Restore is cleared, because it reads
            ' _hasError and _errorLogPath from the manager.
            Case ProcessStage.EndProcess
                ProgressBar.Visible = False

                If m_Restore._hasError Then
                    Using frm As New FormViewLog("Восстановление из резервной копии", m_Restore._errorLogPath, False)
                        frm.ShowDialog()
                    End Using
                End If

                m_Restore = Nothing
                ' Cancel is re-enabled so that Closing lets this Close through; with _currentStep
                ' still on the last page, the result becomes OK.
                btnNext.Enabled = True
                btnCancel.Enabled = True
                Me.Close()

            Case ProcessStage.CancelProcess
                ' Setting -1 makes Closing leave DialogResult unset, and clearing m_Restore stops
                ' Closing from calling ConfirmCancel again.
                _currentStep = -1
                m_Restore = Nothing
                Me.Close()

            ' On an error the form stays open and keeps the manager; whether it can close now
            ' depends on e.Completed above.
            Case ProcessStage.ErrorProcess
                m_Exception = m_Restore.LastException

                If m_Restore._hasError Then
                    Using frm As New FormViewLog("Восстановление из резервной копии", m_Restore._errorLogPath, False)
                        frm.ShowDialog()
                    End Using
                End If

        End Select

        Me.Update()
    End Sub

    ''' Переходим на шаг процесса. Устанавливаем во всех этапах шага подпрогресс "В процессе"
    Private Sub GoToStep(ByVal Step1 As Integer, ByVal State As ProcessStage)
        ' A cancellation leaves the stage rows as they were.
        If State = ProcessStage.CancelProcess Then
            Exit Sub
        End If

        ' Image 0 marks a stage in progress, 1 a finished stage, 2 an error and 3 a warning; each
        ' case marks the previous row finished and bolds the current one.
        Select Case Step1
            Case 0
                ' Первый шаг заголовок подсвечиваем и устанавливаем состояние "В процессе" или "Ошибка".
                LabelStep1.Font = New Font(LabelStep1.Font, FontStyle.Bold)

                If State = ProcessStage.ErrorProcess Then
                    PictureBox1.Image = ImageList1.Images(2)
                    LabelStep1.ForeColor = Color.Red
                Else
                    PictureBox1.Image = ImageList1.Images(0)
                End If
            Case 1
                ' Второй шаг заголовок убираем подсветку,
                LabelStep1.Font = New Font(LabelStep1.Font, FontStyle.Regular)
                ' а на первом шаге устанавливаем состояние "Завершено".
                PictureBox1.Image = ImageList1.Images(1)
                LabelStep2.Font = New Font(LabelStep2.Font, FontStyle.Bold)

                If State = ProcessStage.ErrorProcess Then
                    PictureBox2.Image = ImageList1.Images(2)
                    LabelStep2.ForeColor = Color.Red
                Else
                    PictureBox2.Image = ImageList1.Images(0)
                End If
            Case 2
                ' То же самое
                LabelStep2.Font = New Font(LabelStep2.Font, FontStyle.Regular)
                PictureBox2.Image = ImageList1.Images(1)
                LabelStep3.Font = New Font(LabelStep3.Font, FontStyle.Bold)

                If State = ProcessStage.ErrorProcess Then
                    PictureBox3.Image = ImageList1.Images(2)
                    LabelStep3.ForeColor = Color.Red
                Else
                    PictureBox3.Image = ImageList1.Images(0)
                End If
            ' Stage 3 uses the Access row when connected to Access and the separate restore row
            ' otherwise; states other than the three listed only bold the label.
            Case 3
				Dim Label As Label = Nothing
                Dim Picture As PictureBox = Nothing
                If DB.GetConnectionType(DB.g_Connection) = DB.DBConnectionType.MSAccess Then
                    Label = Me.LabelStep4
                    Picture = Me.PictureBox4
                Else
                    Label = Me.lblPGRestoreStep
                    Picture = Me.pbPGRestoreStep
                End If
                LabelStep3.Font = New Font(LabelStep3.Font, FontStyle.Regular)
				PictureBox3.Image = ImageList1.Images(1)

                Label.Font = New Font(Label.Font, FontStyle.Bold)

                Select Case State
                    Case ProcessStage.ErrorProcess
                        Picture.Image = ImageList1.Images(2)
                        Label.ForeColor = Color.Red
                    Case ProcessStage.WarningProcess
                        Picture.Image = ImageList1.Images(3)
                        Label.ForeColor = Color.Red
                    Case ProcessStage.StartProcess
                        Picture.Image = ImageList1.Images(0)
                End Select
            ' Stage 4 marks the separate restore row finished and moves the highlight onto
            ' LabelStep4.
            Case 4
                Me.lblPGRestoreStep.Font = New Font(lblPGRestoreStep.Font, FontStyle.Regular)
                Me.pbPGRestoreStep.Image = ImageList1.Images(1)
                Me.LabelStep4.Font = New Font(Me.LabelStep4.Font, FontStyle.Bold)

                Select Case State
                    Case ProcessStage.ErrorProcess
                        PictureBox4.Image = ImageList1.Images(2)
                        LabelStep4.ForeColor = Color.Red
                    Case ProcessStage.WarningProcess
                        PictureBox4.Image = ImageList1.Images(3)
                        LabelStep4.ForeColor = Color.Red
                    Case ProcessStage.StartProcess
                        PictureBox4.Image = ImageList1.Images(0)
                End Select
        End Select

    End Sub

    Private Sub FormRestoreDataWizard_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Closed
        ' Re-enables the task that the constructor switched off.
        CreditorClaims.TaskScheduler.Instance.TaskExistsDB.IsActive = True
    End Sub

    ''' Открываем диалоговое окно в настройками восстановления данных из резервной копии
    Private Sub FormRestoreDataWizard_linkLabelClick(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkRestoreProps.LinkClicked
		Using form = New RestorePropsForm(m_Props)
			If form.ShowDialog(Me) = DialogResult.OK Then
                ' Any other dialog result keeps the previous options.
                m_Props = form.SelectedProps
			End If
		End Using
	End Sub

End Class
End Namespace
