' A three-page wizard that checks free disk space, runs a database update in the background and
' then shows the update journal. The pages are panels held in _pages, and SetStep shows exactly
' one of them and sets the buttons; _currentStep is the state shared by all the click handlers.
' Pressing Next on page 0 checks free space for an Access database, then moves to page 1, which
' starts DatabaseUpdater. The updater's progress events feed the progress bar, the text log and
' log4net, and its completion loads the log file into the journal on the last page.
Imports System.IO
Imports System.Threading
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Common
Imports OBVEVO.Analytics
Imports System.ComponentModel
Imports log4net

Namespace CreditorClaims
Public Class DbUpdateWizardForm
    Inherits Form

    Protected _log As ILog = LogManager.GetLogger(GetType(DbUpdateWizardForm))
    ''' <summary>
    ''' Each progress message is written here, and loadDBLog reads this same file back; LogFileName
    ''' exposes its path.
    ''' </summary>
    Protected _writeLog As New WriteLog
    ''' <summary>
    ''' Stays Nothing until step 1 is entered, which the Closing handler relies on.
    ''' </summary>
    Protected _worker As DatabaseUpdater
    'Текущий номер шага
    Protected _currentStep As Integer = 0
    'массив панелей
    Protected _pages As New ArrayList
    'Массив заголовкок этапов
    Protected _stepTitles() As String = New String() {
        "Обновление базы данных",
        "Процесс обновления базы данных",
        "Журнал обновления базы данных"}
    'массив подзаголовков
    Protected _stepSubtitles() As String = New String() {
        "",
        "Подождите, пока идет процесс обновления.",
        ""}

    Public Sub New()
        InitializeComponent()
        GoogleAnalytics.Instance().SendScreen(Text)
    End Sub

    Public ReadOnly Property LogFileName As String
        Get
            Return _writeLog.LogFileName
        End Get
    End Property

    Private Sub DbUpdateWizardForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lDBNew.Text = String.Format("Поддерживаемая версия базы данных: {0}", "6.200.1")
        lDBCurrent.Text = String.Format("Текущая версия базы данных: {0}", SystemBO.GetSystemTableValue("VERSION", Nothing))

        ' The order of adding sets the step indices 0 to 2, which must match _stepTitles and
        ' _stepSubtitles item for item.
        _pages.Add(pnlPage1)
        _pages.Add(pnlPage2)
        _pages.Add(pnlPage3)

        SetStep(0)
    End Sub

    'Переход на следующий шаг
    Private Sub SetStep(CurrentStep As Integer)
        ' Hides and disables every panel first, so only the chosen one ends up visible.
        For Each item As Panel In _pages
            item.Visible = False
            item.Enabled = False
        Next

        ' CurrentStep must be within 0 to _pages.Count - 1, or the ArrayList throws.
        Dim nextpage As Panel = CType(_pages(CurrentStep), Panel)

        nextpage.Visible = True
        nextpage.Enabled = True

        lblStepDesc.Text = _stepTitles(CurrentStep)
        lblStepSubDesc.Text = _stepSubtitles(CurrentStep)

        _currentStep = CurrentStep

        btnNext.Enabled = True
        ' With three pages, step 2 turns Next into Close, and btnNext_Click then closes the form.
        btnNext.Text = IIf(CurrentStep = _pages.Count - 1, "&Закрыть", "&Далее >")

        ' Cancel is off on the last page; Back is off on the last and the first pages.
        btnCancel.Enabled = (CurrentStep < _pages.Count - 1)
        btnBack.Enabled = btnCancel.Enabled AndAlso CurrentStep > 0
    End Sub

    'Нажатие кнопки Далее
    Private Sub btnNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNext.Click
        Try
            Cursor = Cursors.WaitCursor

            ' Computed before the checks, so an early Exit Sub in step 0 leaves the wizard on the
            ' same page.
            Dim NextStep As Integer = _currentStep + 1

            Try
                Select Case _currentStep
                    Case 0
                        'Проверка пространства 
                        If DB.GetConnectionType(DB.g_Connection) = DB.DBConnectionType.MSAccess Then
                            ' A missing database file gives a warning and keeps the user on page
                            ' 0.
                            If Not File.Exists(Settings.Instance.AConnectedDBPath) Then
                                Alert.Warning(Me, "База данных не найдена")
                                Exit Sub
                            End If

                            Dim dbf As New FileInfo(Settings.Instance.AConnectedDBPath)
                            Dim drive As New DriveInfo(dbf.Directory.Root.Name)

                            ' Requires 2.5 times the file size in free space. A 400 MB file needs
                            ' 1000 MB, so with 900 MB free it warns that 1000Mb is required. An
                            ' empty file skips the check.
                            If dbf.Length > 0 AndAlso (dbf.Length * 2.5) > CDbl(drive.TotalFreeSpace) Then
                                Alert.Warning(Me, String.Format("Не хватает свободного места на диске {0}, требуется {1}Mb", drive.Name, CInt((dbf.Length * 2.5 / 1024 / 1024))))
                                Exit Sub
                            End If
                        End If

                    ' On the last page, Next acts as Close.
                    Case 2
                        Me.Close()
                        Exit Sub
                End Select
            Catch ex As Exception
                ' A failure during the check is only logged, and the wizard still advances to the
                ' next step.
                _log.Error("Форма обновления базы данных: Произошла ошибка при проверке свободного места.", ex)
            End Try

            ' The page is switched first, and the action for the new step runs afterwards.
            SetStep(NextStep)

            Try
                Select Case _currentStep
                    Case 1
                        ' DoUpdate only starts the worker and returns at once; the rest happens in
                        ' the worker's event handlers.
                        DoUpdate()
                    Case 2
                        loadDBLog()
                    Case 0
                End Select
            Catch ex As Exception
                Alert.Warning(Me, ex.Message)
            End Try
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub DoUpdate()
        ' This overrides the button states that SetStep just set, keeping Next and Back off while
        ' the update runs.
        btnNext.Enabled = False
        btnCancel.Enabled = True
        btnBack.Enabled = False

        ' A new updater with fresh handlers is created on every entry to step 1.
        _worker = New DatabaseUpdater
        AddHandler _worker.ProgressChanged, New ProgressChangedEventHandler(AddressOf thread_ProgressChanged)
        AddHandler _worker.RunWorkerCompleted, New RunWorkerCompletedEventHandler(AddressOf thread_RunWorkerCompleted)
        AddHandler _worker.ChangeStatus, AddressOf thread_ChangeStatus
        _worker.RunWorkerAsync()
    End Sub

    Private Sub loadDBLog()
        If File.Exists(_writeLog.LogFileName) Then
            Dim log As FileStream = File.OpenRead(_writeLog.LogFileName)
            ' Reads the file with Encoding.Default and puts the whole content into the journal
            ' box.
            Dim sr As New StreamReader(log, System.Text.Encoding.Default)
            Me.txtJournal.Text = sr.ReadToEnd
            log.Close()
        End If
    End Sub

    'Нажатие кнопки Назад
    Private Sub btnBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBack.Click
        If _currentStep > 0 Then
            btnNext.Enabled = True
            SetStep(_currentStep - 1)
        End If
    End Sub

    Private Sub thread_ProgressChanged(ByVal sender As Object, ByVal e As ProgressChangedEventArgs)
        ' Values above 100 are clamped to 100; negative values are not handled.
        ProgressBar.Value = IIf(e.ProgressPercentage > 100, 100, e.ProgressPercentage)
        LabelInfo.Text = e.UserState
        ' Each status message goes to the journal file and to log4net.
        _writeLog.WriteLogText(e.UserState)
        _log.Info(CStr(e.UserState))
    End Sub

    Private Sub thread_RunWorkerCompleted(ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs)
        ' Loads the journal, then SetStep(2) re-enables Next as Close.
        loadDBLog()
        SetStep(2)
    End Sub

    Private Sub thread_ChangeStatus(ByVal sender As Object, ByVal status As Integer)
        ChangeImage(status)
    End Sub

    ''' <summary>
    ''' Statuses 0 to 3 walk through three stages. The active stage gets image 0 and a bold label,
    ''' and a finished stage gets image 1 and a regular label. Any other value changes nothing.
    ''' </summary>
    Private Sub ChangeImage(ByVal status As Integer)
        Select Case status
            Case 0
                PictureBox1.Image = ImageList1.Images(0)
                Label2.Font = New Drawing.Font(Label2.Font, FontStyle.Bold)
            Case 1
                Label2.Font = New Drawing.Font(Label2.Font, FontStyle.Regular)
                PictureBox1.Image = ImageList1.Images(1)
                PictureBox2.Image = ImageList1.Images(0)
                Label3.Font = New Drawing.Font(Label3.Font, FontStyle.Bold)
            Case 2
                Label3.Font = New Drawing.Font(Label3.Font, FontStyle.Regular)
                PictureBox2.Image = ImageList1.Images(1)
                PictureBox3.Image = ImageList1.Images(0)
                Label4.Font = New Drawing.Font(Label4.Font, FontStyle.Bold)
            Case 3
                Label4.Font = New Drawing.Font(Label4.Font, FontStyle.Regular)
                PictureBox3.Image = ImageList1.Images(1)
        End Select
    End Sub

    Private Sub DbUpdateWizardForm_Closing(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        If Not _worker Is Nothing Then
            ' Asks only while the update is running; declining keeps the form open.
            If _worker.IsUpdated Then
                e.Cancel = Not _worker.ConfirmCancel()
                If Not e.Cancel Then
                    ' Polls once a second on the UI thread until the updater reports that it has
                    ' stopped.
                    While (_worker.IsUpdated)
                        Threading.Thread.Sleep(1000)
                    End While
                End If
            End If
        End If
    End Sub

    Private Sub DbUpdateWizardForm_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkClickedEventArgs) Handles txtJournal.LinkClicked
        If Not String.IsNullOrEmpty(e.LinkText) Then
            Me.OpenLink(e.LinkText)
        End If
    End Sub

    ''' <summary>
    ''' Tries the default handler for the link first, then Internet Explorer; if both fail, the
    ''' errors are only logged.
    ''' </summary>
    Private Sub OpenLink(link As String)
        'выбираем браузер по умолчанию
        Try
            Process.Start(link)
        Catch ex As Exception
            _log.Error("Форма обновления базы данных: Произошла ошибка при открытии ссылки в браузере по умолчанию.", ex)
            'открываем с помощью Internet explorer или напрямую
            Try
                Process.Start("iexplore.exe", link)
            Catch ex2 As Exception
                _log.Error("Форма обновления базы данных: Произошла ошибка при открытии ссылки в браузере Internet explorer.", ex2)
            End Try
        End Try
    End Sub
End Class

End Namespace
