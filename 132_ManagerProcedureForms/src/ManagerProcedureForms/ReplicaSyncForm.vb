' Backs up the Access database and then merges it with the connected database on the replica's
' background worker, with a single log panel showing progress. On load, the form builds the
' replica, adds and shows the panel, copies the database into a backup folder, and only then
' starts the merge. The completion handler reports the outcome and records success in
' _synchronized. On closing, the form asks before cancelling a running merge, and its DialogResult
' reflects _synchronized.
Imports System.IO
Imports log4net
Namespace ManagerProcedureForms
Partial Public Class ReplicaSyncForm
#Region "Fields"
    Private _log As ILog = LogManager.GetLogger(GetType(ReplicaSyncForm))
    Private _error As Exception
    Private _replica As GALRIRIX.SyncData.Replica
    ''' <summary>
    ''' Set to True only when the merge finishes without error or cancellation; the Closing handler
    ''' turns it into the DialogResult.
    ''' </summary>
    Private _synchronized As Boolean
    ''' <summary>
    ''' The only step panel. The backup routine also writes to it.
    ''' </summary>
    Dim _logView As New ReplicaSyncControl

    Dim _dbFolder As String
    Dim _backupFolder As String

#End Region
#Region "Конструктор"
    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        OBVEVO.Analytics.GoogleAnalytics.Instance.SendScreen(Me.Text)
    End Sub
#End Region

#Region "Form"
    ''' <summary>
    ''' _stepPanels, _stepTitles and _stepDescriptions are read with the same index, so they must
    ''' keep equal lengths. With one entry each, only step 0 is valid.
    ''' </summary>
    Protected _currentStep As Integer = 0

    Protected _stepPanels As New ArrayList
    Protected _stepTitles() As String = {"Синхронизация"}
    Protected _stepDescriptions() As String = {"Сейчас идет синхронизация баз данных."}

    Private Sub ReplicaSyncForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load


        _dbFolder = Path.GetDirectoryName(OBVEVO.Common.Settings.Instance.ADBPath)
        _backupFolder = Path.Combine(_dbFolder, "Резервные копии")

        ' Must run before RunWorkerAsync below, because _replica is Nothing until then and the
        ' handlers are attached here.
        CreateReplica()
        _stepPanels.Add(_logView)
        Me.AddStepPanels()

        Me.ShowStep(0)

        ' Runs on the UI thread before the merge starts. A failed copy is only logged and does not
        ' prevent the merge.
        Me.BackupDatabase(_backupFolder, OBVEVO.Common.Settings.Instance.ADBPath)


        _replica.WorkerMerge.RunWorkerAsync(OBVEVO.Common.Settings.Instance.AConnectedDBPath)

    End Sub

    Private Sub AddStepPanels()
        Dim panel As Control
        For Each panel In _stepPanels
            panel.Dock = DockStyle.Fill
            panel.Visible = False
            panel.Enabled = False
            Me.Controls.Add(panel)
            ' Index 0 brings the panel to the front of the z-order, so it is docked last and Fill
            ' takes whatever space the other docked controls leave.
            Me.Controls.SetChildIndex(panel, 0)
        Next
    End Sub

    Private Sub CreateReplica()
        ' Only folder names, not full paths, from the connected root are passed to the replica.
        Dim documentFolders As String() = GetDocumentFolders(OBVEVO.Common.Settings.Instance.AConnectedFMRoot)
        Dim connectionString As String = String.Empty

        ' The connection object is used only to read its connection string and is then disposed.
        Using db As IDbConnection = OBVEVO.Data.DB.GetMSAccessConnection(OBVEVO.Common.Settings.Instance.ADBPath)
            connectionString = db.ConnectionString
        End Using

        _replica = New GALRIRIX.SyncData.AMAReplica(OBVEVO.Common.Settings.Instance.ADBPath, connectionString, OBVEVO.Common.Settings.Instance.AFMRoot, documentFolders)

        _logView.Attach(_replica.WorkerMerge, _replica.LoggerMerge)
        AddHandler _replica.WorkerMerge.RunWorkerCompleted, AddressOf WorkerMerge_RunWorkerCompleted
        AddHandler _replica.LoggerMerge.EventAppendInLog, AddressOf _logView.AppendLog
    End Sub

    Private Function GetDocumentFolders(ByVal rootPath As String) As String()
        If Directory.Exists(rootPath) Then
            Dim root As New DirectoryInfo(rootPath)
            ' Keeps subfolders whose names match the pattern, for example "Документы 1".
            Dim folders() As DirectoryInfo = root.GetDirectories("Документы *")

            Return (From folder In folders Select folder.Name).ToArray()
        Else
            ' A missing root yields an empty list instead of an exception.
            Return New String() {}
        End If
    End Function


    Private Sub ShowStep(ByVal stepIndex As Integer)
        Dim panel As Control
        For Each panel In _stepPanels
            panel.Visible = False
            panel.Enabled = False
        Next

        ' An index outside the list throws here.
        Dim currentPanel As Control = _stepPanels(stepIndex)
        currentPanel.Visible = True
        currentPanel.Enabled = True

        lblStepDesc.Text = _stepTitles(stepIndex)
        lblStepSubDesc.Text = _stepDescriptions(stepIndex)

        _currentStep = stepIndex

    End Sub

#End Region


    Private Sub WorkerMerge_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)
        ' If the form is no longer visible, the result is ignored and nothing is reported.
        If Me.Visible Then
            If e.Error IsNot Nothing Then
                _log.Error(e.Error)

                ' Sync and IO errors show their own message, OleDb errors show a generic database
                ' message, and anything else gets the full error box.
                If TypeOf e.Error Is GALRIRIX.SyncData.SyncException Or TypeOf e.Error Is IOException Then
                    OBVEVO.Common.Alert.Info(Me, String.Format("Произошла ошибка: {0}", e.Error.Message))
                ElseIf TypeOf e.Error Is OleDb.OleDbException Then
                    OBVEVO.Common.Alert.Info(Me, "Произошла ошибка при работе с базой данных.")
                Else
                    OBVEVO.Common.Alert.ShowErrorBox(e.Error, Nothing)
                End If
            ElseIf Not e.Cancelled Then
                _synchronized = True
                OBVEVO.Common.Alert.Info(Me, "Синхронизация успешно завершена. " & vbNewLine & "Теперь вы находитесь в основном режиме.")
            End If
            ' The button is relabelled whatever the outcome.
            btnCancel.Text = "Закрыть"
        End If
    End Sub
    Private Sub ReplicaSyncForm_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        If _replica IsNot Nothing AndAlso _replica.WorkerMerge.IsBusy Then
            Try
                ' Suspend stays True only while the question is open. Finally clears it on every
                ' path, including the Return below.
                _replica.WorkerMerge.Suspend = True
                If OBVEVO.Common.Alert.YesNo(Me, "Вы действительно хотите прервать процесс?") Then
                    _replica.WorkerMerge.CancelAsync()
                Else
                    ' Keeps the form open and lets the merge continue.
                    e.Cancel = True
                    Return
                End If
            Finally
                _replica.WorkerMerge.Suspend = False
            End Try
        End If
        Me.DialogResult = IIf(_synchronized, DialogResult.OK, DialogResult.Cancel)
    End Sub

    Private Sub BackupDatabase(ByVal backupFolder As String, ByVal sourcePath As String)

        Dim backupPath As String = ""
        Try
            Dim now As DateTime = DateTime.Now
            ' Each date and time part is padded to two digits, so month 3 becomes "03", which
            ' keeps the names sorting in time order.
            Dim fileName As String = String.Format("ama_{0}-{1}-{2}_{3}-{4}-{5}.mdb", now.Year, now.Month.ToString().PadLeft(2, "0"c), now.Day.ToString().PadLeft(2, "0"c), now.Hour.ToString().PadLeft(2, "0"c), now.Minute.ToString().PadLeft(2, "0"c), now.Second.ToString().PadLeft(2, "0"c))

            If Not Directory.Exists(backupFolder) Then
                Directory.CreateDirectory(backupFolder)
            End If
            backupPath = Path.Combine(backupFolder, fileName)

            ' Without overwrite, a name repeated within the same second makes the copy throw, and
            ' the Catch below handles it.
            File.Copy(sourcePath, backupPath)
        Catch ex As Exception
            ' backupPath is still empty if the failure happened before it was assigned.
            _logView.AppendLog(String.Format("Ошибка при копировании старой базы в папку «Резервные копии» '{0}'", backupPath))
        End Try


    End Sub

End Class
End Namespace
