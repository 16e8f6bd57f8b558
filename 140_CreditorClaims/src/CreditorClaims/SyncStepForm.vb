' Runs a one-step database synchronization dialog. On load it builds a replica for the configured
' database and document folders, copies the current database into a backup folder, and then starts
' the replica's background merge worker. A ReplicaSyncControl wired to that worker and its logger
' shows progress, and the completion handler reports the outcome and records success. Closing
' while the worker is busy pauses it and asks for confirmation before cancelling. DialogResult is
' OK only after a merge that ended without error or cancellation.
Imports log4net

Imports OBVEVO.Common
Imports OBVEVO.Data

Namespace CreditorClaims
Public Class SyncStepForm
    Inherits System.Windows.Forms.Form

    Private Log As ILog = LogManager.GetLogger(GetType(SyncStepForm))

    Private _lastError As Exception
    Private _replica As GALRIRIX.SyncData.Replica
    Private _syncSucceeded As Boolean

    ''' <summary>
    ''' The only step panel. CreateReplica attaches it to the replica's worker and logger, and it
    ''' also receives backup error messages.
    ''' </summary>
    Private _syncControl As ReplicaSyncControl = New ReplicaSyncControl()

    Private _dbFolder As String
    Private _backupFolder As String
    Protected _currentStep As Integer = 0
    Protected _stepPanels As ArrayList = New ArrayList()
    ''' <summary>
    ''' Titles and subtitles are indexed in parallel with _stepPanels, so each array needs one entry
    ''' per panel; with one entry each, only step 0 exists.
    ''' </summary>
    Protected _stepTitles() As String = New String() {"Синхронизация"}
    Protected _stepSubTitles() As String = New String() {"Сейчас идет синхронизация баз данных."}

    Public Sub New()
        MyBase.New()

        Me.InitializeComponent()

        OBVEVO.Analytics.GoogleAnalytics.Instance.SendScreen(Me.Text)
    End Sub

    Private Sub SyncStepForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Me._dbFolder = IO.Path.GetDirectoryName(Settings.Instance.ADBPath)
        Me._backupFolder = IO.Path.Combine(Me._dbFolder, "Резервные копии")

        ' The replica must exist before the worker is started below, because CreateReplica also
        ' attaches the sync control and the completion handler.
        CreateReplica()

        Me._stepPanels.Add(_syncControl)


        InitStepPanels()
        ShowStep(0)

        ' копировать текущую базу перед синхронизацией
        BackupDatabase(_backupFolder, Settings.Instance.ADBPath)
        ' The backup runs synchronously before the merge starts, so the copy holds the database as
        ' it was before any changes; a failed backup is only logged and the merge still starts.
        _replica.WorkerMerge.RunWorkerAsync(Settings.Instance.AConnectedDBPath)
    End Sub

    Private Sub InitStepPanels()
        For Each panel As System.Windows.Forms.Control In Me._stepPanels

            panel.Dock = System.Windows.Forms.DockStyle.Fill
            panel.Visible = False
            panel.Enabled = False

            ' Moving each panel to child index 0 puts it at the front of the z-order, so it is
            ' docked last and fills whatever space the other docked controls leave.
            Me.Controls.Add(panel)
            ' для правильного масштабирования
            Me.Controls.SetChildIndex(panel, 0)
        Next
    End Sub

    Private Sub CreateReplica()
        Dim documentFolders() As String = GetDocumentFolders(Settings.Instance.AConnectedFMRoot)

        Dim connectionString As String = String.Empty
        ' The connection is created only to read its connection string and is disposed at once.
        Using con As IDbConnection = DB.GetMSAccessConnection(Settings.Instance.ADBPath)
            connectionString = con.ConnectionString
        End Using
        Me._replica = New GALRIRIX.SyncData.AMAReplica(Settings.Instance.ADBPath, connectionString, Settings.Instance.AFMRoot, documentFolders)
        Me._syncControl.Attach(Me._replica.WorkerMerge, Me._replica.LoggerMerge)

        AddHandler Me._replica.WorkerMerge.RunWorkerCompleted, AddressOf WorkerMerge_RunWorkerCompleted
        AddHandler Me._replica.LoggerMerge.EventAppendInLog, AddressOf _syncControl.AppendLog
    End Sub

    Private Function GetDocumentFolders(ByVal rootPath As String) As String()
        Dim names() As String

        If IO.Directory.Exists(rootPath) Then
            Dim dir As New IO.DirectoryInfo(rootPath)

            ' Only immediate subdirectories whose names start with the prefix and a space match,
            ' and the result holds bare folder names, not full paths.
            Dim folders As IO.DirectoryInfo() = dir.GetDirectories("Документы *")

            names = folders.Select(Function(d) d.Name).ToArray()
        Else
            ' A missing root yields an empty array rather than Nothing.
            names = New String(-1) {}
        End If

        Return names
    End Function

    Private Sub ShowStep(ByVal stepIndex As Integer)

        For Each panel As System.Windows.Forms.Control In Me._stepPanels
            panel.Visible = False
            panel.Enabled = False
        Next

        ' stepIndex must be valid for _stepPanels and both title arrays; otherwise an exception is
        ' thrown after every panel has already been hidden.
        Dim currentPanel As System.Windows.Forms.Control = CType(Me._stepPanels(stepIndex), System.Windows.Forms.Control)

        currentPanel.Visible = True
        currentPanel.Enabled = True

        'устанавливаем описание шагов
        Me.lblStepDesc.Text = Me._stepTitles(stepIndex)
        Me.lblStepSubDesc.Text = Me._stepSubTitles(stepIndex)
        Me._currentStep = stepIndex
    End Sub

    Private Sub WorkerMerge_RunWorkerCompleted(ByVal sender As Object, ByVal e As ComponentModel.RunWorkerCompletedEventArgs)
        ' Does nothing once the form is no longer visible, for example after it was closed while
        ' cancelling.
        If Not Me.Visible Then
            Exit Sub
        End If

        If e.[Error] IsNot Nothing Then
            Log.[Error](e.[Error])
            ' Every error is logged first. Sync and IO errors then show their own message,
            ' database errors a generic one, and anything else the full error box.
            If TypeOf e.[Error] Is GALRIRIX.SyncData.SyncException _
            Or TypeOf e.[Error] Is IO.IOException Then
                Alert.Info(Me, String.Format("Произошла ошибка: {0}", e.[Error].Message))
            ElseIf TypeOf e.[Error] Is Data.OleDb.OleDbException Then
                Alert.Info(Me, "Произошла ошибка при работе с базой данных.")
            Else
                Alert.ShowErrorBox(e.[Error])
            End If
        Else
            ' A cancelled run shows no message and leaves _syncSucceeded False.
            If Not e.Cancelled Then
                _syncSucceeded = True
                Alert.Info(Me, "Синхронизация успешно завершена. " & vbNewLine & "Теперь вы находитесь в основном режиме.")
            End If
        End If
        Me.btnCancel.Text = "Закрыть"
    End Sub

    Private Sub SyncStepForm_Closing(ByVal sender As Object, ByVal e As ComponentModel.CancelEventArgs) Handles MyBase.Closing

        If Me._replica IsNot Nothing AndAlso Me._replica.WorkerMerge.IsBusy Then
            Try
                ' The worker is suspended while the question is shown, and Finally resumes it on
                ' every path, including the Return when the user declines.
                CType(Me._replica.WorkerMerge, GALRIRIX.SyncData.BackgroundWorkerTimer).Suspend = True
                If Alert.YesNo(Me, "Вы действительно хотите прервать процесс?") Then
                    Me._replica.WorkerMerge.CancelAsync()
                Else
                    e.Cancel = True
                    Return
                End If
            Finally
                CType(Me._replica.WorkerMerge, GALRIRIX.SyncData.BackgroundWorkerTimer).Suspend = False
            End Try
        End If

        ' Reached when the worker was idle or cancellation was confirmed; the result is OK only if
        ' the completion handler recorded success.
        Me.DialogResult = CType(IIf(Me._syncSucceeded, Windows.Forms.DialogResult.OK, Windows.Forms.DialogResult.Cancel), Windows.Forms.DialogResult)
    End Sub

    ''' <summary>
    ''' создание папки резервных копий и резервное копирование базы
    ''' </summary>
    Private Sub BackupDatabase(ByVal backupFolder As String, ByVal dbPath As String)
        Dim backupPath As String = ""

        Try
            Dim now As DateTime = DateTime.Now
            ' Each date and time part is padded to two digits, so month 3 becomes 03.
            Dim fileName As String = String.Format("ama_{0}-{1}-{2}_{3}-{4}-{5}.mdb", _
            now.Year, now.Month.ToString().PadLeft(2, "0"c), now.Day.ToString().PadLeft(2, "0"c), _
            now.Hour.ToString().PadLeft(2, "0"c), now.Minute.ToString().PadLeft(2, "0"c), now.Second.ToString().PadLeft(2, "0"c))
            ' проверяем наличие папки резервных копий
            If Not IO.Directory.Exists(backupFolder) Then
                IO.Directory.CreateDirectory(backupFolder)
            End If
            backupPath = IO.Path.Combine(backupFolder, fileName)

            ' File.Copy does not overwrite, so a second backup within the same second throws and
            ' is only logged.
            IO.File.Copy(dbPath, backupPath)
        Catch ex As Exception
            ' If the failure happens before the path is built, backupPath is still empty in this
            ' message.
            _syncControl.AppendLog(String.Format("Ошибка при копировании старой базы в папку «Резервные копии» '{0}'", backupPath))

        End Try

    End Sub
End Class
End Namespace
