' Creates and restores zip backups of the application's data: the database (an Access file, or a
' PostgreSQL dump made and loaded through PgUtilsWorker), the user template folder and,
' optionally, each manager's file-storage folder. DoWorkBackup and DoWorkRestore are thread bodies
' that run a fixed sequence of steps. Each step reports through one shared ProcessStateEventArgs
' raised by the Change event and is followed by a check of isCancelProcess. RequestCancel, called
' from another thread, holds workers at their checkpoints on a shared AutoResetEvent while it asks
' the user. When a run ends with the flag set, the worker's Finally block starts DoWorkCancel,
' which deletes paths created by extraction and moves renamed originals back.
Imports System.IO
Imports System.Threading
Imports ICSharpCode.SharpZipLib.Zip
Imports log4net
Imports OBVEVO.Data
Imports OBVEVO.Data.ManagerDS
Imports OBVEVO.Data.BO
Imports OBVEVO.Data.CS.PGBackup
Imports OBVEVO.Common

Namespace CreditorClaims
''' <summary>
''' An instance is built for one run: the backup or restore thread and the rollback thread are
''' created with it, and the workers share its lists, counters and progress object.
''' </summary>
Public Class BackupWorker
    ''' <summary>
    ''' Raised by ReportProgress with the same progressArgs object every time, on the worker thread
    ''' that calls it; handlers see its current values and should copy what they keep, because the
    ''' worker keeps changing it.
    ''' </summary>
    Public Event Change As ContextEventHandler


    ''' <summary>
    ''' Holds the exception that ended a run; the workers clear it at start, and a failure during
    ''' rollback in DoWorkCancel also stores here.
    ''' </summary>
    Public _lastException As Exception


    ''' <summary>
    ''' Body is DoWorkBackup; the thread is created with the instance and started by its owner.
    ''' </summary>
    Public _backupThread As New Thread(AddressOf DoWorkBackup)


    ''' <summary>
    ''' Body is DoWorkRestore; started by the owner of a restore instance.
    ''' </summary>
    Public _restoreThread As New Thread(AddressOf DoWorkRestore)


    ''' <summary>
    ''' Path of a temporary text file holding an error message (SaveErrorToFile) or the list of
    ''' copies that could not be deleted (DeleteOldCopies).
    ''' </summary>
    Public _tempFilePath As String = String.Empty


    ''' <summary>
    ''' Set when _tempFilePath holds something the caller should show.
    ''' </summary>
    Public _hasError As Boolean = False


    ''' <summary>
    ''' When False, backup collects only the database and templates, and restore extracts only
    ''' entries classified as database, dump or template.
    ''' </summary>
    Private fileStorageIsIncluded As Boolean


    ''' <summary>
    ''' Set only by the restore constructor; read by DeleteOldCopies.
    ''' </summary>
    Private deleteCopiesAfterRestore As Boolean


    ''' <summary>
    ''' Zip written by BackupToArchive or read by the restore steps.
    ''' </summary>
    Private archiveFilePath As String


    ''' <summary>
    ''' Parent folder, with a trailing backslash, of the root being listed; CalcCurrentFolders
    ''' strips it from full paths to form entry names, so it is set again before each root is
    ''' listed.
    ''' </summary>
    Private RootPath As String = String.Empty
    ''' <summary>
    ''' Bytes to archive, added to by CalculateBackupFiles, CalcCurrentFolders and
    ''' CalculateForPostgresDumpFile, and compared with free space on the archive's drive.
    ''' </summary>
    Private totalSizeToSave As Long = 0
    ''' <summary>
    ''' Uncompressed entry sizes summed by CalculateRestoreFiles, split between file-storage entries
    ''' and the database or dump entry, for the free-space checks in DoWorkRestore.
    ''' </summary>
    Private fileStorageSizeToRestore As Long = 0
    Private baseSizeToRestore As Long = 0
    ''' <summary>
    ''' Number of archive entries, shown as the total in the extraction message.
    ''' </summary>
    Private archiveEntryCount As Integer = 0

    ''' <summary>
    ''' FileEntry list of what a backup archives. In a restore the same list describes the current
    ''' data before it is renamed aside, and DeleteOldCopies walks it. Folder entries come after
    ''' their contents.
    ''' </summary>
    Private backupFiles As ArrayList = New ArrayList

    ''' <summary>
    ''' The one args object every ReportProgress call sends; each step overwrites its fields before
    ''' reporting.
    ''' </summary>
    Private progressArgs As New ProcessStateEventArgs

    Private logger As ILog = LogManager.GetLogger("Backup")


    ''' <summary>
    ''' Temp-folder path for the PostgreSQL dump. RestoreFilesFromArchive may change its extension
    ''' from .backup to .bak to match the archive, and both workers delete the file in their Finally
    ''' blocks.
    ''' </summary>
    Private dumpFilePath As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), OBVEVO.Common.Settings.Instance.PgBackupDumpName)

    ''' <summary>
    ''' Written as the zip comment by BackupToArchive and read back by IsWin1251Archive to choose
    ''' the code page for entry names.
    ''' </summary>
    Private Const Win1251Comment As String = "win1251"

    ''' <summary>
    ''' Shared by all instances. RequestCancel signals it once the user has answered; a worker that
    ''' saw isPause at a checkpoint waits on it until then.
    ''' </summary>
    Private Shared waitHandle As EventWaitHandle = New AutoResetEvent(False)


    ''' <summary>
    ''' True only while RequestCancel's confirmation dialog is open.
    ''' </summary>
    Private isPause As Boolean = False


    ''' <summary>
    ''' Set by the user's Yes, by failing or refused steps, and by ErrorInSub; checked after every
    ''' step and inside loops, and when still set at the end of a worker it triggers rollback.
    ''' </summary>
    Private isCancelProcess As Boolean = False


    Private responsibleThread As Thread


    ''' <summary>
    ''' Rollback thread, started from a worker's Finally block when the run ends cancelled or
    ''' failed.
    ''' </summary>
    Private cancelThread As Thread = New Thread(AddressOf DoWorkCancel)


    ''' <summary>
    ''' Files and folders created by RestoreFilesFromArchive; DoWorkCancel deletes them.
    ''' </summary>
    Private newFolderPathList As ArrayList = New ArrayList


    ''' <summary>
    ''' Pairs from CheckRestoreFilesInArchive with _sourceDir as the original path and _entryPath as
    ''' its renamed copy; DeleteOldCopies uses them to find the copies and DoWorkCancel to move them
    ''' back.
    ''' </summary>
    Private oldFolderPathList As ArrayList = New ArrayList

    ''' <summary>
    ''' Backup constructor; deleteCopiesAfterRestore stays False.
    ''' </summary>
    Public Sub New(ByVal includeFileStorage As Boolean, ByVal archivePath As String)
        fileStorageIsIncluded = includeFileStorage
        archiveFilePath = archivePath
    End Sub

    ''' <summary>
    ''' Restore constructor; deleteCopies decides whether the renamed current data is deleted after
    ''' a successful restore.
    ''' </summary>
    Public Sub New(ByVal includeFileStorage As Boolean, ByVal deleteCopies As Boolean, ByVal archivePath As String)
        fileStorageIsIncluded = includeFileStorage
        deleteCopiesAfterRestore = deleteCopies
        archiveFilePath = archivePath
    End Sub

    ''' <summary>
    ''' Called from another thread while a worker runs. Setting isPause first makes the worker block
    ''' on waitHandle at its next checkpoint while the Yes/No dialog is open; the answer becomes
    ''' isCancelProcess, and Set releases the worker, which then either continues or stops at its
    ''' next check.
    ''' </summary>
    Public Sub RequestCancel()
        isPause = True
        isCancelProcess = Alert.YesNo(Nothing, "Вы действительно хотите прервать процесс?")
        isPause = False
        waitHandle.Set()
    End Sub

    ''' <summary>
    ''' Restore sequence: measure the current data and the archive, check name lengths, free space
    ''' and the pg_restore version, rename the current data aside, extract, load the dump for
    ''' PostgreSQL, then optionally delete the renamed copies. A failing or cancelled step stops the
    ''' run before the next.
    ''' </summary>
    Private Sub DoWorkRestore()
        Try
            ' Starts with code page 1251; CalculateRestoreFiles switches to 866 for archives not
            ' marked with Win1251Comment.
            ZipStrings.CodePage = 1251

            _lastException = Nothing
            Me.responsibleThread = Me._restoreThread
            isCancelProcess = False
            newFolderPathList.Clear()

            ' Position 1000 is the wrap limit for the cycling counters in CalcCurrentFolders and
            ' CalculateRestoreFiles.
            Me.progressArgs.Position = 1000
            Me.progressArgs.IsCancelled = True
            Me.progressArgs.SelectedIndex = 0
            ReportProgress()
            ' Lists the current data as it stands; DeleteOldCopies later maps these entries onto
            ' their renamed copies.
            CalculateBackupFiles()
            If isCancelProcess Then Exit Sub
            CalculateRestoreFiles()
            If isCancelProcess Then Exit Sub
            CheckArchivePathLengths()
            If isCancelProcess Then Exit Sub
            ' For Access, when file storage and database share a drive their sizes are summed
            ' against that drive, otherwise each is checked on its own drive; for other connection
            ' types only file storage is checked. Example: 300 MB of storage and 200 MB of
            ' database on one drive need 500 MB free there.
            If DB.GetConnectionType(DB.g_Connection) = DB.DBConnectionType.MSAccess Then
                If Path.GetPathRoot(Settings.Instance.AConnectedFMRoot) = Path.GetPathRoot(Settings.Instance.AConnectedDBPath) Then

                    Dim backupSize As Long = Me.fileStorageSizeToRestore + Me.baseSizeToRestore

                    If backupSize > Util.GetFreeSpace(Path.GetPathRoot(Settings.Instance.AConnectedDBPath)) Then
                        isCancelProcess = True
                        ' Bytes to megabytes: 524288000 / 1048576 shows as 500.00.
                        Dim needBackupSizeInMb As Double = backupSize / 1048576
                        Alert.Warning(Nothing, "Извините, но свободное место на диске отсутствует. Резервная копия не может быть создана." + ControlChars.CrLf + "Для создания резервной копии необходимо " + needBackupSizeInMb.ToString("0.00") + "Мб, освободите место на диске и повторите попытку.")


                        isCancelProcess = True
                        Exit Sub
                    End If
                Else

                    If Me.fileStorageSizeToRestore > Util.GetFreeSpace(Path.GetPathRoot(Settings.Instance.AConnectedFMRoot)) Then
                        isCancelProcess = True
                        Dim needBackupSizeInMb As Double = Me.fileStorageSizeToRestore / 1048576
                        Alert.Warning(Nothing, "Извините, но свободное место на диске " + Path.GetPathRoot(Settings.Instance.AConnectedFMRoot) + " отсутствует. Резервная копия не может быть создана." + ControlChars.CrLf + "Для создания резервной копии необходимо " + needBackupSizeInMb.ToString("0.00") + "Мб, освободите место на диске и повторите попытку.")


                        isCancelProcess = True
                        Exit Sub
                    End If

                    If Me.baseSizeToRestore > Util.GetFreeSpace(Path.GetPathRoot(Settings.Instance.AConnectedDBPath)) Then
                        isCancelProcess = True
                        Dim needBackupSizeInMb As Double = Me.baseSizeToRestore / 1048576
                        Alert.Warning(Nothing, "Извините, но свободное место на диске " + Path.GetPathRoot(Settings.Instance.AConnectedDBPath) + " отсутствует. Резервная копия не может быть создана." + ControlChars.CrLf + "Для создания резервной копии необходимо " + needBackupSizeInMb.ToString("0.00") + "Мб, освободите место на диске и повторите попытку.")


                        isCancelProcess = True
                        Exit Sub
                    End If
                End If
            ElseIf Me.fileStorageSizeToRestore > Util.GetFreeSpace(Path.GetPathRoot(Settings.Instance.AConnectedFMRoot)) Then
                isCancelProcess = True
                Dim needBackupSizeInMb As Double = Me.fileStorageSizeToRestore / 1048576
                Alert.Warning(Nothing, "Извините, но свободное место на диске " + Path.GetPathRoot(Settings.Instance.AConnectedFMRoot) + " отсутствует. Резервная копия не может быть создана." + ControlChars.CrLf + "Для создания резервной копии необходимо " + needBackupSizeInMb.ToString("0.00") + "Мб, освободите место на диске и повторите попытку.")


                isCancelProcess = True
                Exit Sub
            End If
            ' A missing pg_restore or a server query failure is rethrown with a clearer message
            ' and reaches the outer Catch blocks; a server newer than the utility ends the run
            ' with a warning and an error state instead of an exception.
            If OBVEVO.Data.DB.GetConnectionType(OBVEVO.Data.DB.g_Connection) = OBVEVO.Data.DB.DBConnectionType.PostgreSQL Then
                Try
                    PgUtilsWorker.CheckPostgresServerAndUtilVersions(OBVEVO.Data.DB.g_Connection, Path.Combine(OBVEVO.Common.Settings.Instance.PgUtilsDir, "pg_restore.exe"))
                Catch fnfex As FileNotFoundException
                    Throw New FileNotFoundException("Файл утилиты восстановления из резервной копии pg_restore не был найден в папке pg_utils", fnfex)

                Catch boex As BOException
                    Throw New BOException("Произошла ошибка при получении версии сервера базы данных PostgreSQL", boex)
                Catch versionMismatchException As ServerVersionMismatchException
                    logger.InfoFormat("Версия сервера базы данных PostgreSQL выше чем версия утилиты резервного копирования")

                    logger.InfoFormat("Версия сервера: {0}", OBVEVO.Data.CS.PGBackup.PgUtilsWorker.GetDbServerVersion(OBVEVO.Data.DB.g_Connection))

                    logger.InfoFormat("Версия утилиты: {0}", OBVEVO.Data.CS.PGBackup.PgUtilsWorker.GetRestoreUtilVersion())

                    Alert.Warning(Nothing, "Версия сервера базы данных PostgreSQL выше чем версия утилиты восстановления из резервной копии pg_restore, скачайте утилиту с официального сайта PostgreSQL и скопируйте в папку pg_utils по пути, где установлен Помощник Арбитражного Управляющего")

                    progressArgs.SelectedIndex = 2
                    progressArgs.Message = "Восстановление закончено"
                    progressArgs.Progress = 0
                    progressArgs.State = ProcessState.ErrorProcess
                    ReportProgress()
                    isCancelProcess = True
                    Exit Sub
                End Try
            End If
            ' SelectedIndex marks the current step for the progress display.
            progressArgs.SelectedIndex = 1
            ReportProgress()


            ' Renames the current data to ' (Копия n)' before extraction, so extracted files take
            ' the original locations while the old data survives under the copy name for rollback.
            CheckRestoreFilesInArchive()
            If isCancelProcess Then Exit Sub

            progressArgs.SelectedIndex = 2
            ReportProgress()
            RestoreFilesFromArchive()
            If isCancelProcess Then Exit Sub

            If Settings.Instance.DBConnectionType = "PG" Then
                progressArgs.SelectedIndex = 3
                progressArgs.Message = "Восстановление базы данных из дампа"
                ReportProgress()
                Try
                    ' Loads the extracted dump, whose path may have been switched to .bak during
                    ' extraction; a failure is shown and rethrown to the outer handlers.
                    PgUtilsWorker.RestoreFromBackup(dumpFilePath)
                Catch ex As Exception
                    Alert.Warning(Nothing, ex.Message)
                    Throw
                End Try
            End If

            ' PostgreSQL has the extra dump step, so its later step indices are one higher than
            ' for Access.
            If DB.GetConnectionType(DB.g_Connection) = DB.DBConnectionType.MSAccess Then
                progressArgs.SelectedIndex = 3
            Else
                progressArgs.SelectedIndex = 4
            End If

            progressArgs.IsCancelled = False
            ReportProgress()
            ' Does nothing unless deleteCopiesAfterRestore was passed as True.
            DeleteOldCopies()
            If isCancelProcess Then Exit Sub

            If DB.GetConnectionType(DB.g_Connection) = DB.DBConnectionType.MSAccess Then
                progressArgs.SelectedIndex = 4
            Else
                progressArgs.SelectedIndex = 5
            End If
            progressArgs.Message = "Восстановление закончено"
            progressArgs.Progress = 0
            progressArgs.State = ProcessState.EndProcess
            ReportProgress()
        Catch ex As UnauthorizedAccessException
            SaveErrorToFile(ex)
            ErrorInSub(ex)
        Catch ex As IOException
            SaveErrorToFile(ex)
            ErrorInSub(ex)
        Catch ex As Exception
            ErrorInSub(ex)
        Finally
            ' Whatever the outcome, removes the temp dump and puts the process-wide code page back
            ' to 866.
            If IO.File.Exists(dumpFilePath) Then IO.File.Delete(dumpFilePath)
            ZipStrings.CodePage = 866
            Me._restoreThread.Interrupt()
            If isCancelProcess Then cancelThread.Start()
        End Try
    End Sub

    ''' <summary>
    ''' Records an exception message in a new temp file and exposes it through _tempFilePath and
    ''' _hasError.
    ''' </summary>
    Private Sub SaveErrorToFile(ByVal ex As Exception)
        _hasError = True
        _tempFilePath = IO.Path.GetTempFileName
        Using writer As New StreamWriter(_tempFilePath)
            writer.WriteLine(ex.Message)
            writer.Close()
        End Using
    End Sub


    ''' <summary>
    ''' Common failure path: stores and logs the exception, reports an error state, and sets
    ''' isCancelProcess so the caller's Finally block starts rollback.
    ''' </summary>
    Private Sub ErrorInSub(ByVal ex As Exception)
        _lastException = ex
        logger.Error(_lastException.Message, _lastException)
        progressArgs.Message = "Резервное копирование закончено"
        progressArgs.Position = 0
        progressArgs.State = ProcessState.ErrorProcess
        ReportProgress()
        isCancelProcess = True
    End Sub


    ''' <summary>
    ''' Backup sequence: for PostgreSQL check pg_dump and write the dump, list files, check free
    ''' space, require a single active user and close the connection, then write the archive.
    ''' </summary>
    Private Sub DoWorkBackup()
        Try
            ZipStrings.CodePage = 1251

            _lastException = Nothing
            Me.responsibleThread = Me._backupThread
            isCancelProcess = False
            newFolderPathList.Clear()

            progressArgs.Position = 1000
            progressArgs.IsCancelled = True
            progressArgs.SelectedIndex = 0

            ReportProgress()

            ' The dump is written before listing so CalculateForPostgresDumpFile can measure it
            ' and BackupToArchive can include it.
            If OBVEVO.Data.DB.GetConnectionType(OBVEVO.Data.DB.g_Connection) = OBVEVO.Data.DB.DBConnectionType.PostgreSQL Then
                progressArgs.Message = "Выгрузка дампа базы PostgreSQL"
                ReportProgress()

                Try
                    PgUtilsWorker.CheckPostgresServerAndUtilVersions(OBVEVO.Data.DB.g_Connection, Path.Combine(OBVEVO.Common.Settings.Instance.PgUtilsDir, "pg_dump.exe"))
                Catch fnfex As FileNotFoundException
                    Throw New FileNotFoundException("Файл утилиты резервного копирования pg_dump не был найден в папке pg_utils", fnfex)

                Catch boex As BOException
                    Throw New BOException("Произошла ошибка при получении версии сервера базы данных PostgreSQL", boex)

                Catch versionMismatchException As ServerVersionMismatchException
                    logger.InfoFormat("Версия сервера базы данных PostgreSQL выше чем версия утилиты резервного копирования")

                    logger.InfoFormat("Версия сервера: {0}", OBVEVO.Data.CS.PGBackup.PgUtilsWorker.GetDbServerVersion(OBVEVO.Data.DB.g_Connection))

                    logger.InfoFormat("Версия утилиты: {0}", OBVEVO.Data.CS.PGBackup.PgUtilsWorker.GetBackupUtilVersion())

                    Alert.Warning(Nothing, "Версия сервера базы данных PostgreSQL выше чем версия утилиты резервного копирования pg_dump, скачайте утилиту с официального сайта PostgreSQL и скопируйте в папку pg_utils по пути, где установлен Помощник Арбитражного Управляющего")

                    progressArgs.SelectedIndex = 2
                    progressArgs.Message = "Резервное копирование закончено"
                    progressArgs.Progress = 0
                    progressArgs.State = ProcessState.ErrorProcess
                    ReportProgress()
                    isCancelProcess = True
                    Exit Sub
                End Try

                OBVEVO.Data.CS.PGBackup.PgUtilsWorker.MakeBackup(dumpFilePath)
            End If

            CalculateBackupFiles()

            If DB.GetConnectionType(DB.g_Connection) = DB.DBConnectionType.PostgreSQL Then
                CalculateForPostgresDumpFile()
            End If

            If isCancelProcess Then Exit Sub

            ' Uses the uncompressed total against the archive's drive, so compression is not
            ' counted on.
            If totalSizeToSave > Util.GetFreeSpace(Path.GetPathRoot(archiveFilePath)) Then
                isCancelProcess = True
                Dim needBackupSizeInMb As Double = Me.totalSizeToSave / 1048576
                Alert.Warning(Nothing, "Извините, но свободное место на диске отсутствует. Резервная копия не может быть создана." + ControlChars.CrLf + "Для создания резервной копии необходимо " + needBackupSizeInMb.ToString("0.00") + "Мб, освободите место на диске и повторите попытку.")

                Exit Sub
            End If

            progressArgs.SelectedIndex = 1
            ReportProgress()

            ' More than one active user refuses the backup; otherwise the database connection is
            ' closed before archiving starts.
            If BO.LegacyBO.GetActiveUserCount() > 1 Then
                Alert.Warning(Nothing, "Создание резервной копии невозможно: база используется пользователями.")
                isCancelProcess = True
                Exit Sub
            Else
                DB.CloseDatabaseConnection()
            End If

            BackupToArchive()

            If isCancelProcess Then Exit Sub


            progressArgs.SelectedIndex = 2
            progressArgs.Message = "Резервное копирование закончено"
            progressArgs.Progress = 0
            progressArgs.State = ProcessState.EndProcess
            ReportProgress()
        Catch ex As Exception
            ' Any failure is recorded and reported as an error, and isCancelProcess makes the
            ' Finally block start rollback.
            _lastException = ex

            logger.Error(_lastException.Message, _lastException)
            progressArgs.Message = "Резервное копирование закончено"
            progressArgs.Position = 0
            progressArgs.State = ProcessState.ErrorProcess
            ReportProgress()
            isCancelProcess = True
        Finally
            If IO.File.Exists(dumpFilePath) Then IO.File.Delete(dumpFilePath)
            ZipStrings.CodePage = 866
            Me._backupThread.Interrupt()
            ' The dump and code page are reset as in DoWorkRestore before rollback starts.
            If isCancelProcess Then cancelThread.Start()
        End Try
    End Sub


    ''' <summary>
    ''' Rollback: deletes everything extraction created, then moves each renamed original back to
    ''' its name, reporting progress throughout; a failure is stored in _lastException and still
    ''' ends in the cancelled state.
    ''' </summary>
    Private Sub DoWorkCancel()
        Try
            progressArgs.IsCancelled = False
            ' Position and Progress start at the count and DeleteFiles gets -1, so each deleted
            ' file or folder lowers Progress by one.
            progressArgs.Position = newFolderPathList.Count
            progressArgs.Progress = newFolderPathList.Count
            For Each newFolderPath As String In Me.newFolderPathList
                DeleteFiles(newFolderPath, -1)
            Next

            progressArgs.Position = oldFolderPathList.Count
            For Each folderPiece As FileEntry In oldFolderPathList

                progressArgs.Message = "Переименование файлов:" + Path.GetFileName(folderPiece._entryPath)
                ' Counts down per entry: with 3 renamed entries Progress shows 3, 2, 1.
                progressArgs.Progress = progressArgs.Position - Me.oldFolderPathList.IndexOf(folderPiece)

                ReportProgress()

                ' Only a renamed directory passes; any folder now at the original path, such as
                ' one made by extraction, is deleted first so MoveTo can take its name.
                If (IO.Directory.Exists(folderPiece._entryPath) = True Or IO.File.Exists(folderPiece._entryPath) = True) AndAlso IO.Directory.Exists(folderPiece._entryPath) = True Then
                    If IO.Directory.Exists(folderPiece._sourceDir) = True Then
                        DeleteFiles(folderPiece._sourceDir, -1)
                    End If
                    Dim backupsFolders As IO.DirectoryInfo = New IO.DirectoryInfo(folderPiece._entryPath)
                    backupsFolders.MoveTo(folderPiece._sourceDir)
                End If

                ' A renamed file, such as the Access database, is moved back to its original name.
                If IO.File.Exists(folderPiece._entryPath) = True Then
                    Dim backupsFile As IO.FileInfo = New IO.FileInfo(folderPiece._entryPath)
                    backupsFile.MoveTo(folderPiece._sourceDir)
                End If
            Next
            progressArgs.IsCancelled = True
            progressArgs.State = ProcessState.CancelProcess
            progressArgs.Position = 0
            progressArgs.Message = ""
            ReportProgress()
        Catch ex As Exception
            Me._lastException = ex
            progressArgs.IsCancelled = True
            progressArgs.State = ProcessState.CancelProcess

            logger.Error(ex.Message, ex)
            ReportProgress()
        Finally
            cancelThread.Interrupt()
        End Try
    End Sub


    ''' <summary>
    ''' Rebuilds backupFiles from the database file (Access only), the user template folder and,
    ''' when included, every manager's folder, each listed relative to its own parent so entry names
    ''' start with the folder's name.
    ''' </summary>
    Private Sub CalculateBackupFiles()
        backupFiles.Clear()
        If DB.GetConnectionType(DB.g_Connection) = DB.DBConnectionType.MSAccess Then
            RootPath = Path.GetDirectoryName(Settings.Instance.AConnectedDBPath) + "\"
            ' Example: D:\Data\base.mdb becomes FileEntry("D:\Data\", "base.mdb").
            backupFiles.Add(New FileEntry(RootPath, Settings.Instance.AConnectedDBPath.Replace(RootPath, "")))
            totalSizeToSave += New FileInfo(Settings.Instance.AConnectedDBPath).Length
        End If

        ' With the template folder at C:\Docs\Templates, RootPath is "C:\Docs\" and entries read
        ' "Templates\a.doc" and "Templates/".
        RootPath = Path.GetDirectoryName(OBVEVO.Common.Settings.Instance.UserTemplateFolder(True)) + "\"
        backupFiles.AddRange(CalcCurrentFolders(OBVEVO.Common.Settings.Instance.UserTemplateFolder(True)))

        If fileStorageIsIncluded Then
            ' Pause and cancel are checked once per manager before that manager's folder is
            ' listed.
            For Each manager As ManagerRow In BO.ManagerBO.GetAll(Nothing).Manager
                If isPause Then waitHandle.WaitOne()
                If isCancelProcess Then Exit Sub
                Dim folder As String = BO.FileStorageBO.GetManagerFolderPath(manager.manager_id, Nothing)
                RootPath = Path.GetDirectoryName(folder) + "\"
                backupFiles.AddRange(CalcCurrentFolders(folder))
            Next
        End If
    End Sub



    ''' <summary>
    ''' Recursively lists a file or folder as FileEntry items relative to RootPath, adding each
    ''' file's length to totalSizeToSave. Returns an empty list once cancelled and for a path that
    ''' is neither file nor folder.
    ''' </summary>
    Private Function CalcCurrentFolders(ByVal itemPath As String) As IList
        If isCancelProcess Then
            Return New ArrayList
        End If

        ' Cycling counter: with Position 1000, the 1000th item leaves Progress at 1000, and the
        ' next one wraps it to 0 and then 1.
        If Me.progressArgs.Progress = Me.progressArgs.Position Then
            Me.progressArgs.Progress = 0
        End If

        Me.progressArgs.Progress += 1

        progressArgs.Message = "Получение списка файлов: " + Path.GetFileName(itemPath)
        ReportProgress()

        Dim str_archive As New ArrayList

        If Directory.Exists(itemPath) Then
            Dim fileEntries() As String = Directory.GetFiles(itemPath)
            Dim childFileName As String
            For Each childFileName In fileEntries
                If isCancelProcess Then Return New ArrayList
                str_archive.AddRange(CalcCurrentFolders(childFileName))
            Next

            Dim subdirectoryEntries() As String = Directory.GetDirectories(itemPath)

            For Each childDirectoryName As String In subdirectoryEntries
                If isCancelProcess Then Return New ArrayList
                str_archive.AddRange(CalcCurrentFolders(childDirectoryName))
            Next
            ' The folder's own entry, marked by a trailing "/", is added after its children, so in
            ' backupFiles contents always come before their folder.
            itemPath = itemPath.Replace(RootPath, "")
            str_archive.Add(New FileEntry(RootPath, itemPath + "/"))
            Return str_archive
        ElseIf File.Exists(itemPath) Then
            Dim oFileInfo As New FileInfo(itemPath)

            totalSizeToSave += oFileInfo.Length

            itemPath = itemPath.Replace(RootPath, "")
            str_archive.Add(New FileEntry(RootPath, itemPath))
            Return str_archive
        End If
        Return str_archive
    End Function

    ''' <summary>
    ''' Adds the PostgreSQL dump from the temp folder as a top-level entry and counts its size;
    ''' called only after MakeBackup has written it.
    ''' </summary>
    Private Sub CalculateForPostgresDumpFile()
        RootPath = IO.Path.GetDirectoryName(Me.dumpFilePath) + "\"
        Me.backupFiles.Add(New FileEntry(Me.RootPath, Me.dumpFilePath.Replace(Me.RootPath, "")))
        Me.totalSizeToSave += New IO.FileInfo(Me.dumpFilePath).Length
    End Sub

    ''' <summary>
    ''' Moves every current data location (manager folders if included, the template folder, the
    ''' Access file) to a ' (Копия n)' name sharing one n, after checking that no other user is
    ''' active, and records each move in oldFolderPathList.
    ''' </summary>
    Private Sub CheckRestoreFilesInArchive()
        Dim newPath As String = String.Empty
        Dim arrayFolder As ArrayList = New ArrayList
        Try
            Me.oldFolderPathList.Clear()
            Me.progressArgs.Position = 1
            If Me.fileStorageIsIncluded Then
                ' Position is sized to the manager folders plus the template folder.
                Me.progressArgs.Position = BO.ManagerBO.GetAll(Nothing).Manager.Count + 1
                For Each manager As ManagerRow In BO.ManagerBO.GetAll(Nothing).Manager
                    If isCancelProcess Then Exit Sub
                    Dim folder As String = BO.FileStorageBO.GetManagerFolderPath(manager.manager_id, Nothing)
                    arrayFolder.Add(folder)
                Next
            End If
            arrayFolder.Add(Settings.Instance.UserTemplateFolder(True))
            If DB.GetConnectionType(DB.g_Connection) = DB.DBConnectionType.MSAccess Then
                arrayFolder.Add(OBVEVO.Common.Settings.Instance.AConnectedDBPath)
            End If
            ' One shared suffix so all renamed items carry the same copy number.
            Dim differences As String = ReplacementFolder(arrayFolder)

            If BO.LegacyBO.GetActiveUserCount() > 1 Then
                Alert.Warning(Nothing, "Создание резервной копии невозможно: база используется пользователями.")
                isCancelProcess = True
                Exit Sub
            Else
                DB.CloseDatabaseConnection()
            End If

            System.GC.Collect()
            For Each itemPath As String In arrayFolder
                If isCancelProcess Then Exit Sub
                If Directory.Exists(itemPath) Then
                    Dim di As DirectoryInfo = New DirectoryInfo(itemPath)
                    progressArgs.Message = "Переименование файла:" + Path.GetFileName(itemPath)
                    ' Example: D:\Store\Templates becomes D:\Store\Templates (Копия 2) when the
                    ' suffix is 2.
                    newPath = itemPath + " (Копия " + differences + ")"
                    If IO.Directory.Exists(itemPath) = True Then
                        di.MoveTo(newPath)
                    End If
                    ' Recorded only after the move succeeded, so rollback sees only items that
                    ' really were renamed.
                    Me.oldFolderPathList.Add(New FileEntry(itemPath, newPath))
                    progressArgs.Progress = arrayFolder.IndexOf(itemPath)
                    ReportProgress()
                End If
                If IO.File.Exists(itemPath) = True Then
                    Dim fi As FileInfo = New FileInfo(itemPath)
                    progressArgs.Message = "Переименование файла:" + Path.GetFileName(itemPath)
                    newPath = itemPath + " (Копия " + differences + ")"
                    If IO.File.Exists(itemPath) = True Then
                        fi.MoveTo(newPath)
                    End If
                    Me.oldFolderPathList.Add(New FileEntry(itemPath, newPath))
                    progressArgs.Progress = arrayFolder.IndexOf(itemPath)
                    ReportProgress()
                End If
            Next
        Catch ex As Exception
            ' If nothing exists at newPath the failing rename did not happen, and a message naming
            ' the path is thrown to DoWorkRestore; otherwise the run is only marked cancelled, so
            ' rollback moves back what was renamed.
            logger.Error(ex.Message, ex)
            If Directory.Exists(newPath) = False And IO.File.Exists(newPath) = False Then
                Throw New Exception("Невозможно получить доступ к файлу или папке: " + newPath.Remove(newPath.Length - 4, 4))
            End If
            isCancelProcess = True
        End Try
    End Sub


    ''' <summary>
    ''' For each path finds the smallest n from 1 for which 'path (Копия n)' is neither file nor
    ''' folder, and returns the largest of these. Example: A has copies 1 and 2, B none; A needs 3,
    ''' B needs 1, so "3" is returned.
    ''' </summary>
    Private Function ReplacementFolder(ByVal pathList As ArrayList) As String
        Dim iteration As Integer = 1
        Dim everIteration As Integer = 1
        For Each newPath As String In pathList
            Dim fullDirectoriPath As String = newPath + " (Копия " + iteration.ToString + ")"
            Do While (IO.File.Exists(fullDirectoriPath) = True Or IO.Directory.Exists(fullDirectoriPath) = True)
                iteration += 1
                fullDirectoriPath = newPath + " (Копия " + iteration.ToString + ")"
            Loop
            If iteration > everIteration Then
                everIteration = iteration
            End If
            iteration = 1
        Next
        Return everIteration.ToString
    End Function


    ''' <summary>
    ''' After a successful restore, deletes the renamed copies of the former data, entry by entry;
    ''' failures are listed in a temp file for the caller and leave a warning state instead of
    ''' stopping the loop.
    ''' </summary>
    Private Sub DeleteOldCopies()
        Dim writer As StreamWriter
        Dim filePath As String
        If deleteCopiesAfterRestore Then
            _tempFilePath = IO.Path.GetTempFileName()
            writer = New StreamWriter(_tempFilePath)
            filePath = String.Empty
            Try
                For Each entry As FileEntry In backupFiles
                    Try
                        If isPause Then waitHandle.WaitOne()
                        If isCancelProcess Then Exit Sub
                        filePath = entry.GetFullPath()
                        For Each renamedEntry As FileEntry In oldFolderPathList
                            ' Maps an original path onto its copy by prefix:
                            ' D:\Store\Templates\a.doc becomes D:\Store\Templates (Копия 1)\a.doc.
                            If filePath.StartsWith(renamedEntry._sourceDir) Then
                                filePath = filePath.Replace(renamedEntry._sourceDir, renamedEntry._entryPath)
                            End If
                        Next
                        progressArgs.Position = backupFiles.Count
                        progressArgs.Progress = backupFiles.IndexOf(entry)
                        ' Folder entries end in "/"; as they follow their contents in backupFiles,
                        ' the non-recursive Directory.Delete normally finds them already emptied.
                        If filePath.EndsWith("/") Then
                            filePath = filePath.Remove(filePath.Length - 1, 1)
                        End If
                        progressArgs.Message = "Удаление временных файлов: " + Path.GetFileName(filePath)
                        If Directory.Exists(filePath) Then
                            Directory.Delete(filePath)
                        End If
                        If File.Exists(filePath) Then
                            File.Delete(filePath)
                        End If
                        ReportProgress()
                    Catch ex As Exception
                        writer.WriteLine("Не удалось удалить временный(ую) файл(папку) " + filePath)
                        writer.WriteLine("Рекомендуем удалить вручную.")
                        _hasError = True
                        progressArgs.State = ProcessState.WarningProcess
                        ReportProgress()
                        logger.Error(ex.Message, ex)
                    End Try
                Next
            Finally
                writer.Close()
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Recursively deletes a file or folder tree, files before their folder, adding sum to Progress
    ''' for each item removed; DoWorkCancel passes -1 to count down.
    ''' </summary>
    Private Sub DeleteFiles(ByVal targetPath As String, ByVal sum As Integer)
        If Directory.Exists(targetPath) Then
            Dim folderPath As String = targetPath
            ' A trailing "/" is removed for listing the contents; the folder itself is deleted by
            ' the path as passed.
            If folderPath.EndsWith("/") Then
                folderPath = folderPath.Remove(folderPath.Length - 1, 1)
            End If
            Dim fileEntries() As String = Directory.GetFiles(folderPath)
            Dim childFileName As String
            For Each childFileName In fileEntries
                progressArgs.Message = "Удаление: " + Path.GetFileName(childFileName)
                progressArgs.Progress = progressArgs.Progress + sum
                File.Delete(childFileName)
                ReportProgress()
            Next
            Dim subdirectoryEntries() As String = Directory.GetDirectories(folderPath)
            For Each childDirectoryName As String In subdirectoryEntries
                DeleteFiles(childDirectoryName, sum)
            Next
            progressArgs.Message = "Удаление: " + Path.GetFileName(folderPath)
            progressArgs.Progress = progressArgs.Progress + sum
            Directory.Delete(targetPath)
            ReportProgress()
        End If
        If File.Exists(targetPath) Then
            progressArgs.Message = "Удаление: " + Path.GetFileName(targetPath)
            progressArgs.Progress = progressArgs.Progress + sum
            File.Delete(targetPath)
            ReportProgress()
        End If
    End Sub

    ''' <summary>
    ''' Refuses an archive with a file whose name alone exceeds 255 characters, or whose path under
    ''' the file-storage root does; a failure to open the archive goes through ErrorInSub, which
    ''' also sets isCancelProcess.
    ''' </summary>
    Private Sub CheckArchivePathLengths()
        Try
            Using archive As New ZipFile(archiveFilePath)
                For Each entry As ZipEntry In archive
                    If Not entry.IsDirectory Then
                        If Path.GetFileName(entry.Name).Length > 255 Then
                            isCancelProcess = True
                            Alert.Warning(Nothing, "В архиве имеется файл, путь до которого содержит более 255 символов, дальнейшая распаковка невозможна.")
                            Exit Sub
                        End If
                        If Path.Combine(Settings.Instance.AConnectedFMRoot, entry.Name).Length > 255 Then
                            isCancelProcess = True
                            Alert.Warning(Nothing, "В архиве имеется файл, путь до которого содержит более 255 символов, дальнейшая распаковка невозможна.")
                            Exit Sub
                        End If
                    End If
                Next
            End Using
        Catch ex As Exception
            ErrorInSub(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Streams the archive in order, choosing a target root per entry, and writes folders and
    ''' files, recording each created path for rollback. Only database, dump and template entries
    ''' are written unless file storage is included.
    ''' </summary>
    Private Sub RestoreFilesFromArchive()
        Dim zipStream As ZipInputStream = Nothing
        Dim isSpecialFile As Boolean = False
        Try
            zipStream = New ZipInputStream(File.OpenRead(archiveFilePath))
            Dim entry As ZipEntry = zipStream.GetNextEntry()
            Dim index As Integer = 1
            Do While entry IsNot Nothing
                Dim entryName As String = entry.Name
                If entryName.EndsWith("/") Then
                    entryName = entryName.Remove(entryName.Length - 1, 1)
                End If
                ' Same substitution as in CalculateRestoreFiles; < and > are not allowed in
                ' Windows file names.
                entryName = ReplaceAngleBrackets(entryName)
                progressArgs.Message = "Разархивация (" + index.ToString() + " из " + archiveEntryCount.ToString() + "): " + Path.GetFileName(entryName)
                progressArgs.Progress = 0
                ' ToCapacity and CalcPercent work as a pair: a 5242880-byte entry gives Position
                ' 5242880 with Progress in bytes, while one over Int32 range gives Position 100
                ' with Progress in percent.
                progressArgs.Position = ToCapacity(entry.Size)
                ReportProgress()
                Dim targetRoot As String = Settings.Instance.AConnectedFMRoot
                ' The Access database entry goes to the database's folder rather than the
                ' file-storage root.
                If Settings.Instance.DBConnectionType = "MA" AndAlso Path.GetFileName(entryName).ToLower() = Path.GetFileName(Settings.Instance.AConnectedDBPath) Then
                    targetRoot = Path.GetDirectoryName(Settings.Instance.AConnectedDBPath)
                    isSpecialFile = True
                End If
                ' A PostgreSQL dump entry (name starting "ama_" with a .backup or .bak extension)
                ' goes to the dump's temp folder.
                If Settings.Instance.DBConnectionType = "PG" AndAlso Path.GetFileName(entryName).ToLower().StartsWith("ama_") Then
                    If Path.GetExtension(entryName) = ".backup" OrElse Path.GetExtension(entryName) = ".bak" Then
                        If Path.GetExtension(entryName) = ".bak" Then
                            ' Keeps dumpFilePath equal to the extracted file so
                            ' PgUtilsWorker.RestoreFromBackup reads it.
                            dumpFilePath = dumpFilePath.Replace(".backup", ".bak")
                        End If
                        targetRoot = Path.GetDirectoryName(dumpFilePath)
                        isSpecialFile = True
                    End If
                End If
                ' Entries inside the templates folder go to the file-storage root even when file
                ' storage is excluded.
                If Path.GetDirectoryName(entryName).ToLower().IndexOf("Шаблоны документов".ToLower()) <> -1 Then
                    targetRoot = Settings.Instance.AConnectedFMRoot
                    isSpecialFile = True
                End If
                ' The flag is cleared here so the next entry is classified afresh.
                If isSpecialFile Or fileStorageIsIncluded Then
                    If isSpecialFile Then
                        isSpecialFile = False
                    End If
                    ' Entries whose resolved path leaves targetRoot are logged and skipped; with
                    ' root D:\Store, an entry "..\x.txt" resolves to D:\x.txt and is not written.
                    If Not IsPathInsideFolder(targetRoot, Path.Combine(targetRoot, entryName)) Then
                        logger.Warn("Элемент архива пропущен, так как его путь выходит за пределы папки восстановления: " + entry.Name)
                    ElseIf entry.IsDirectory Then
                        Directory.CreateDirectory(Path.Combine(targetRoot, entryName))
                        newFolderPathList.Add(Path.Combine(targetRoot, entryName))
                    Else
                        Dim targetStream As FileStream = Nothing
                        Try
                            ' Recorded before the file is created, so a cancel mid-write still
                            ' removes the partial file.
                            newFolderPathList.Add(Path.Combine(targetRoot, entryName))
                            If Not Directory.Exists(Path.GetDirectoryName(Path.Combine(targetRoot, entryName))) Then
                                Directory.CreateDirectory(Path.GetDirectoryName(Path.Combine(targetRoot, entryName)))
                                newFolderPathList.Add(Path.GetDirectoryName(Path.Combine(targetRoot, entryName)))
                            End If
                            targetStream = File.Create(Path.Combine(targetRoot, entryName))
                            If entry.Size > 0 Then
                                Dim readTotal As Long = 0
                                Dim size As Integer = 1048576
                                ' A VB array declared with bound size has size + 1 elements, here
                                ' 1048577 bytes.
                                Dim buffer(size) As Byte
                                Dim reading As Boolean = True
                                Do While reading
                                    progressArgs.Progress = CalcPercent(readTotal, entry.Size)
                                    size = zipStream.Read(buffer, 0, buffer.Length)
                                    If size > 0 Then
                                        targetStream.Write(buffer, 0, size)
                                    Else
                                        reading = False
                                    End If
                                    ReportProgress()
                                    readTotal += size
                                    If isPause Then waitHandle.WaitOne()
                                    ' Leaving here runs both Finally blocks, closing the target
                                    ' file and the zip stream.
                                    If isCancelProcess Then Exit Sub
                                Loop
                            End If
                        Finally
                            If targetStream IsNot Nothing Then targetStream.Close()
                        End Try
                    End If
                End If
                entry = zipStream.GetNextEntry()
                index += 1
            Loop
        Finally
            If zipStream IsNot Nothing Then zipStream.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Resolves both paths to absolute form without trailing separators and accepts the folder
    ''' itself or anything under it. Example: base C:\Data accepts C:\Data\a but rejects C:\DataX\a,
    ''' because the prefix must include the separator.
    ''' </summary>
    Private Function IsPathInsideFolder(ByVal baseFolder As String, ByVal candidatePath As String) As Boolean
        If String.IsNullOrEmpty(baseFolder) Then baseFolder = Directory.GetCurrentDirectory()
        Dim basePath As String = Path.GetFullPath(baseFolder).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar)
        Dim fullPath As String = Path.GetFullPath(candidatePath).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar)
        If String.Equals(fullPath, basePath, StringComparison.OrdinalIgnoreCase) Then Return True
        Return fullPath.StartsWith(basePath + Path.DirectorySeparatorChar, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' True when the zip comment equals the marker that BackupToArchive writes.
    ''' </summary>
    Private Function IsWin1251Archive(ByVal archivePath As String) As Boolean
        Return New ZipFile(archivePath).ZipFileComment = Win1251Comment
    End Function

    ''' <summary>
    ''' Counts entries and sums their uncompressed sizes, classed as database or dump versus file
    ''' storage; cancels the restore when no database or dump entry is present.
    ''' </summary>
    Private Sub CalculateRestoreFiles()
        archiveEntryCount = 0
        Dim zipStream As ZipInputStream = Nothing
        ' The dump's expected names come from the configured dump name with either extension,
        ' compared with lowercase entry names.
        Dim dumpName As String = Path.GetFileNameWithoutExtension(dumpFilePath)
        Dim backupName As String = dumpName + ".backup"
        Dim bakName As String = dumpName + ".bak"
        Try
            ' ZipStrings.CodePage is process-wide. The value set here also applies during
            ' RestoreFilesFromArchive, until the Finally block of DoWorkRestore resets it.
            If Not IsWin1251Archive(archiveFilePath) Then
                ZipStrings.CodePage = 866
            End If
            zipStream = New ZipInputStream(File.OpenRead(archiveFilePath))
            Dim entry As ZipEntry = zipStream.GetNextEntry()
            Do While entry IsNot Nothing
                If isPause Then waitHandle.WaitOne()
                If isCancelProcess Then Exit Sub
                archiveEntryCount += 1
                Dim entryName As String = entry.Name
                If entryName.EndsWith("/") Then
                    entryName = entryName.Remove(entryName.Length - 1, 1)
                End If
                entryName = ReplaceAngleBrackets(entryName)
                progressArgs.Message = "Расчет размера файлов: " + Path.GetFileName(entryName)
                If progressArgs.Progress = progressArgs.Position Then
                    progressArgs.Progress = 0
                End If
                progressArgs.Progress += 1
                ReportProgress()
                Dim fileName As String = Path.GetFileName(entryName).ToLower()
                ' Example: with the dump named ama_base, an entry ".../ama_base.bak" on a
                ' PostgreSQL connection counts toward baseSizeToRestore, everything else toward
                ' file storage.
                If fileName = Path.GetFileName(Settings.Instance.AConnectedDBPath) AndAlso DB.GetConnectionType(DB.g_Connection) = DB.DBConnectionType.MSAccess Then
                    baseSizeToRestore += entry.Size
                ElseIf (fileName = backupName OrElse fileName = bakName) AndAlso DB.GetConnectionType(DB.g_Connection) = DB.DBConnectionType.PostgreSQL Then
                    baseSizeToRestore += entry.Size
                Else
                    fileStorageSizeToRestore += entry.Size
                End If
                entry = zipStream.GetNextEntry()
            Loop
        Finally
            If zipStream IsNot Nothing Then zipStream.Close()
        End Try
        If baseSizeToRestore = 0 Then
            Alert.Warning(Nothing, "Восстановление из резервной копии невозможно: базы данных нет в архиве.")
            isCancelProcess = True
        End If
    End Sub

    ''' <summary>
    ''' Turns &lt; and &gt; into « and » so entry names are valid Windows file names; used in both
    ''' the measuring and the extraction pass so names match.
    ''' </summary>
    Private Function ReplaceAngleBrackets(ByVal name As String) As String
        Return name.Replace("<", "«").Replace(">", "»")
    End Function

    ''' <summary>
    ''' Writes every backupFiles entry into a new zip at maximum compression, marking it with
    ''' Win1251Comment; stops between or during entries when isCancelProcess is set.
    ''' </summary>
    Private Sub BackupToArchive()
        Using zipStream As New ZipOutputStream(File.Open(archiveFilePath, FileMode.Create))
            Try
                If isPause Then waitHandle.WaitOne()
                If isCancelProcess Then Exit Sub
                zipStream.SetLevel(9)
                zipStream.SetComment(Win1251Comment)
                For Each entry As FileEntry In backupFiles
                    If isPause Then waitHandle.WaitOne()
                    If isCancelProcess Then Exit Sub
                    Dim entryName As String = entry._entryPath
                    If entryName.EndsWith("/") Then
                        entryName = entryName.Remove(entryName.Length - 1, 1)
                    End If
                    ' Progress is reset per entry; AddEntryToArchive sets it as bytes are copied.
                    progressArgs.Message = "Архивация (" + (backupFiles.IndexOf(entry) + 1).ToString() + " из " + backupFiles.Count.ToString() + "): " + Path.GetFileName(entryName)
                    progressArgs.Progress = 0
                    progressArgs.Position = 0
                    ReportProgress()
                    AddEntryToArchive(zipStream, entry)
                Next
            Finally
                ' Finish runs even on an early exit, so the zip is closed with the entries written
                ' so far.
                zipStream.Finish()
                zipStream.Close()
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Adds one FileEntry: a folder as an empty entry, a file as copied data with its length
    ''' declared. Returns False and sets isCancelProcess when reading fails, returns False on
    ''' cancel, and returns True otherwise, including when the path no longer exists.
    ''' </summary>
    Private Function AddEntryToArchive(ByVal zipStream As ZipOutputStream, ByVal entry As FileEntry) As Boolean
        ' Plain concatenation, relying on _sourceDir ending with a backslash.
        Dim fullPath As String = entry._sourceDir + entry._entryPath
        Select Case True
            Case Directory.Exists(fullPath)
                ' The entry name keeps its trailing "/", which marks a folder entry in the zip.
                Dim archiveEntry As New ZipEntry(entry._entryPath) With {.DateTime = DateTime.Now}
                zipStream.PutNextEntry(archiveEntry)
            Case File.Exists(fullPath)
                Dim buffer(1048576) As Byte
                Using sourceStream As FileStream = File.OpenRead(fullPath)
                    Try
                        Dim archiveEntry As New ZipEntry(entry._entryPath) With {.DateTime = DateTime.Now, .Size = sourceStream.Length}
                        zipStream.PutNextEntry(archiveEntry)
                        Dim readCount As Integer
                        Dim reading As Boolean = True
                        Do While reading
                            If isPause Then waitHandle.WaitOne()
                            If isCancelProcess Then
                                ' The declared size is cut to the bytes already written so it
                                ' matches the data before CloseEntry.
                                archiveEntry.Size = sourceStream.Position
                                zipStream.CloseEntry()
                                Return False
                            End If
                            readCount = sourceStream.Read(buffer, 0, buffer.Length)
                            If readCount > 0 Then
                                zipStream.Write(buffer, 0, readCount)
                                progressArgs.Progress = CalcPercent(sourceStream.Position, sourceStream.Length)
                                progressArgs.Position = ToCapacity(sourceStream.Length)
                                ReportProgress()
                            Else
                                reading = False
                            End If
                        Loop
                    Catch ex As Exception
                        ' A file that cannot be read is reported to the user and ends the backup
                        ' through isCancelProcess.
                        Alert.Error("Невозможно сжать файл " + fullPath + ControlChars.CrLf + "Возможно файл используеться другим приложением.", ex)
                        isCancelProcess = True
                        Return False
                    Finally
                        sourceStream.Flush()
                        sourceStream.Close()
                    End Try
                End Using
        End Select
        Return True
    End Function

    ''' <summary>
    ''' When total fits in Int32 it returns current unchanged (a byte count, matching ToCapacity's
    ''' Position); otherwise a percentage. Example: current 1500000000 of total 3000000000 gives
    ''' 1500000000 / 30000000 = 50.
    ''' </summary>
    Private Function CalcPercent(ByVal current As Long, ByVal total As Long) As Integer
        Dim result, parsed As Integer
        If Integer.TryParse(CStr(total), parsed) Then
            result = CInt(current)
        Else
            result = CInt(current / (total / 100.0))
        End If
        Return result
    End Function

    ''' <summary>
    ''' Returns the value itself when it fits in Int32, otherwise 100, the scale CalcPercent then
    ''' uses.
    ''' </summary>
    Private Function ToCapacity(ByVal value As Long) As Integer
        Dim result, parsed As Integer
        If Integer.TryParse(CStr(value), parsed) Then
            result = parsed
        Else
            result = 100
        End If
        Return result
    End Function

    ''' <summary>
    ''' Every progress change in this class goes through here with the shared progressArgs.
    ''' </summary>
    Protected Sub ReportProgress()
        RaiseEvent Change(Me, progressArgs)
    End Sub

    ''' <summary>
    ''' Holds two paths whose meaning depends on the list: in backupFiles a parent folder and a name
    ''' relative to it, in oldFolderPathList an original path and its renamed copy.
    ''' </summary>
    Private Class FileEntry
        Public _sourceDir As String
        Public _entryPath As String

        ''' <summary>
        ''' Uses Path.Combine, whereas AddEntryToArchive joins the two strings directly.
        ''' </summary>
        Public Function GetFullPath() As String
            Return Path.Combine(_sourceDir, Me._entryPath)
        End Function

        Public Sub New(ByVal sourceDir As String, ByVal entryPath As String)
            _sourceDir = sourceDir
            Me._entryPath = entryPath
        End Sub
    End Class
End Class
End Namespace
