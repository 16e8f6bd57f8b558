' Runs a database upgrade on a background thread, taking the connected database from its recorded
' version up to the version the application expects. RunUpdate drives the sequence: check the
' PostgreSQL dump and restore tools, close the connection, copy the database to a temporary file,
' apply every release on the path between the two versions, copy a backup into a backups folder,
' and for an Access file copy the upgraded temporary file over the original. Each release runs its
' embedded SQL script one statement at a time, then every data migration whose version test
' matches that release. Progress text goes out through ReportProgress and stage numbers through
' the ChangeStatus event. A cancel request from the UI thread pauses the worker at its next
' checkpoint until the user answers.
Imports System.Text
Imports System.IO
Imports System.Text.RegularExpressions
Imports log4net
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Data.DB
Imports OBVEVO.Data.CS.PGBackup
Imports OBVEVO.DBUpdate

Namespace ManagerProcedureForms
''' <summary>
''' Callers use the shared Instance and start it with RunWorkerAsync; OnDoWork is the entry point on
''' the worker thread. The fields hold the paths, versions and progress counter for a run. They also
''' hold flags that the worker thread and the UI thread's RequestCancel both read and write.
''' </summary>
Public Class DatabaseUpdateWorker
    Inherits System.ComponentModel.BackgroundWorker

    ''' <summary>
    ''' Backing field for Instance. Once it is set, the same object is reused for every later run in
    ''' the process, together with the paths and versions its constructor captured.
    ''' </summary>
    Private Shared _instance As DatabaseUpdateWorker

    ''' <summary>
    ''' Creates the object on first read. The constructor reads g_Connection, Settings and
    ''' WorkspaceState at that moment, so the captured values reflect the state at first access and
    ''' are not refreshed on later reads.
    ''' </summary>
    Public Shared ReadOnly Property Instance() As DatabaseUpdateWorker
        Get
            If (_instance Is Nothing) Then
                _instance = New DatabaseUpdateWorker
            End If
            Return _instance
        End Get
    End Property

    ''' <summary>
    ''' Ordered list of known releases, filled from WorkspaceState in the constructor.
    ''' FindNextRelease steps from one version to the next by position in this list, so the list's
    ''' order defines the upgrade path.
    ''' </summary>
    Private _versionReleases As List(Of VersionRelease)
    ''' <summary>
    ''' Folder that holds the database: the Access file's directory, or the configured root folder
    ''' for other connection types. The backups folder and the temp path are built under it, and the
    ''' 2.50 release passes it to the file storage move.
    ''' </summary>
    Private _dbFolder As String
    Private _backupFolder As String
    ''' <summary>
    ''' Path of the pre-upgrade copy: a copy of the Access file, or a pg_dump archive for
    ''' PostgreSQL. OnDoWork deletes it in its Finally whatever the outcome.
    ''' </summary>
    Private _tempDbPath As String

    ''' <summary>
    ''' Both versions are read once in the constructor. RunUpdate upgrades only when _currentVersion
    ''' is lower than _newVersion.
    ''' </summary>
    Private _currentVersion As AMAVersion 'версия текущей базы
    Private _newVersion As AMAVersion 'версия новой базы
    ''' <summary>
    ''' Running percentage passed to ReportProgress. The budget is 10 for the copy, 70 shared among
    ''' the releases, 10 for the backup and 10 for the Access replace. Each step adds its share only
    ''' after it succeeds.
    ''' </summary>
    Private _progress As Integer
    'true, пока пользователь подтверждает отмену обновления
    Private _isAskingCancel As Boolean = False
    ''' <summary>
    ''' Set to True by a confirmed RequestCancel or by a pg_dump version mismatch in CheckPgUtils.
    ''' RunUpdate resets it at the start of each run, and the worker reads it only through
    ''' IsCancelled, which waits while a cancel dialog is open.
    ''' </summary>
    Private _isCancelled As Boolean = False
    ''' <summary>
    ''' Starts True and turns False only after all five MailOut ALTER TABLE commands succeed.
    ''' Because it is an instance field of the shared Instance, it stays False for later runs in the
    ''' same process.
    ''' </summary>
    Private _addMailOutColumns As Boolean = True
    ''' <summary>
    ''' Same rule as _addMailOutColumns, for the four MailRegistry columns.
    ''' </summary>
    Private _addMailRegistryColumns As Boolean = True

    ''' <summary>
    ''' Raised by OnChangeStatus with the stage numbers 0 to 3 that RunUpdate passes.
    ''' </summary>
    Public Event ChangeStatus As StatusChangedHandler
    ''' <summary>
    ''' True only while OnDoWork runs, and exposed through IsUpdated. The Finally in OnDoWork clears
    ''' it even when the upgrade throws.
    ''' </summary>
    Private _isUpdated As Boolean = False

    Private Shared Log As ILog = LogManager.GetLogger(GetType(DatabaseUpdateWorker))
    ''' <summary>
    ''' AutoResetEvent shared across the class. IsCancelled waits on it while a cancel dialog is
    ''' open, and RequestCancel sets it once the answer is known. Each Set releases one waiter and
    ''' the event then resets itself, which matches the single worker thread.
    ''' </summary>
    Private Shared _cancelWaitHandle As System.Threading.EventWaitHandle = New Threading.AutoResetEvent(False)
    ''' <summary>
    ''' Keeps the Contact.shortname column from being attempted twice in one pass.
    ''' UpdateWithoutTransaction sets it to True at its start, and UpdateTo2731 or UpdateTo3950
    ''' clears it after the first attempt.
    ''' </summary>
    Private Shared _addContactShortName As Boolean = True

    Public Shared Function GetConnectedDbVersion() As AMAVersion
        Return WorkspaceState.ConnectedDBVersion
    End Function

    Public Shared Function GetAppDbVersion() As AMAVersion
        Return WorkspaceState.DBVersionApp
    End Function

    Public Shared Function IsDatabaseUpToDate() As Boolean
        ' System.Version equality compares every component, so 3.130 and 3.130.0 count as
        ' different versions: the unset Build of 3.130 is -1, which compares lower than 0.
        Return GetAppDbVersion().Version = GetConnectedDbVersion().Version
    End Function

    Public Shared Function IsDatabaseOutdated() As Boolean
        ' True only when the connected database is older. A database newer than the application
        ' gives False here and also False from IsDatabaseUpToDate.
        Return GetConnectedDbVersion().Version < GetAppDbVersion().Version
    End Function

    Public ReadOnly Property IsUpdated() As Boolean
        Get
            Return Me._isUpdated
        End Get
    End Property

    Public Sub New()
        ' ReportProgress throws unless WorkerReportsProgress is True, and CancelAsync needs
        ' WorkerSupportsCancellation. Both are set before any path is derived.
        Me.WorkerReportsProgress = True
        Me.WorkerSupportsCancellation = True

        ' The connection type is read from the live g_Connection at construction time. Example: an
        ' Access file at D:\Data\base.mdb gives _dbFolder D:\Data, a backups folder
        ' D:\Data\Резервные копии and a temp path D:\Data\_tempDB.
        If GetConnectionType(g_Connection) = DBConnectionType.MSAccess Then
            _dbFolder = Path.GetDirectoryName(Settings.Instance.AConnectedDBPath)
        Else
            _dbFolder = Settings.Instance.AConnectedFMRoot
        End If

        _backupFolder = Path.Combine(_dbFolder, "Резервные копии")
        _tempDbPath = Path.Combine(_dbFolder, "_tempDB")
        ' For PostgreSQL the temp file is a pg_dump archive, so it gets the .backup extension that
        ' BackupDatabase also uses for its copies. For Access the temp path has no extension.
        If (GetConnectionType(g_Connection) = DBConnectionType.PostgreSQL) Then
            _tempDbPath += ".backup"
        End If
        _versionReleases = New List(Of VersionRelease)
        ' The versions are captured once here. A later change in WorkspaceState is not seen by
        ' this instance, because the instance is shared and reused.
        _currentVersion = GetConnectedDbVersion()
        _newVersion = GetAppDbVersion()

        Me._versionReleases = WorkspaceState.GetVersionReleases()
    End Sub

    ''' <summary>
    ''' Runs on the worker thread. Every exception is caught, logged and reported as progress text,
    ''' so RunWorkerCompleted receives no Error. Callers learn of a failure only from the reported
    ''' messages and from ChangeStatus never reaching 3.
    ''' </summary>
    Protected Overrides Sub OnDoWork(ByVal e As System.ComponentModel.DoWorkEventArgs)
        ' Raises any attached DoWork handlers before the upgrade starts.
        MyBase.OnDoWork(e)

        Try
            Me._isUpdated = True
            ' Progress restarts at 0 because the shared instance may already have run once in this
            ' process.
            _progress = 0

            ' Logs the from and to versions and reports at 0 percent before any check or copy.
            LogUpdateStarted()

            RunUpdate()

            ' Also reached after a cancel, after a tool version mismatch, or when no upgrade was
            ' needed, because RunUpdate returns normally in those cases. The finish message is
            ' therefore reported for them as well.
            LogUpdateFinished()
        Catch ex As Exception
            LogUpdateError(ex.Message, ex)
        Finally
            ' The temp copy is deleted whatever the outcome. A copy of the pre-upgrade data
            ' survives only if BackupDatabase reached its File.Copy before the run ended.
            If (File.Exists(Me._tempDbPath)) Then
                File.Delete(Me._tempDbPath)
            End If
            Me._isUpdated = False
        End Try
    End Sub

    ''' <summary>
    ''' The stages are copy (status 0), upgrade (status 1), backup (status 2), the Access replace,
    ''' and then status 3, with a cancel check after each of the first three. A False from
    ''' CheckPgUtils, or a connected version that is not lower than the app version, ends the run
    ''' with no stage raised and no file copied.
    ''' </summary>
    Private Sub RunUpdate()
        _isCancelled = False
        ' For PostgreSQL a tool problem either throws, which ends the run through OnDoWork, or
        ' returns False. Either way the connection stays open and nothing is copied.
        If (CheckPgUtils()) Then
            ' The application's connection is closed before any copy is made. UpdateDatabase later
            ' opens its own connection, and its Finally leaves g_Connection as Nothing.
            CloseDatabaseConnection()
            If (Me._currentVersion.Version < Me._newVersion.Version) Then
                OnChangeStatus(0)

                'копируем рабочую базу во временную базу
                Me.CopyDatabaseToTemp(10)

                'если операция отменена, то больше не выполняем
                If IsCancelled() Then
                    Exit Sub
                End If

                OnChangeStatus(1)

                Me.UpdateDatabase(70, Me._currentVersion, Me._newVersion)

                If IsCancelled() Then
                    Exit Sub
                End If

                OnChangeStatus(2)

                ' For PostgreSQL the backup source is the dump taken before the upgrade. For
                ' Access it is the original file, which the upgrade never touched because every
                ' change went to the temp copy. Either way the backups folder receives the
                ' pre-upgrade data.
                Dim path As String = String.Empty
                If Settings.Instance.DBConnectionType = "PG" Then
                    path = Me._tempDbPath
                Else
                    path = Settings.Instance.AConnectedDBPath
                End If

                Me.BackupDatabase(10, Me._backupFolder, path)

                'если операция отменена, то больше не выполняем
                If IsCancelled() Then
                    Exit Sub
                End If

                ' Only Access needs this step. PostgreSQL was upgraded in place, while an Access
                ' upgrade exists only in the temp copy until this copy runs.
                If Settings.Instance.DBConnectionType = "MA" Then
                    Me.ReplaceDatabaseWithTemp(10)
                End If

                ' Status 3 is raised only when every earlier stage finished and no cancel was
                ' confirmed.
                OnChangeStatus(3)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Adds progressStep only on success. Any failure is wrapped with the temp path and propagates
    ''' to OnDoWork, which ends the run before the database is opened for the upgrade.
    ''' </summary>
    Private Sub CopyDatabaseToTemp(ByVal progressStep As Integer)
        ReportProgress(_progress, "Копирование базы данных во временную базу")
        Try
            ' PostgreSQL writes a pg_dump archive to the temp path. Access copies the file with
            ' overwrite allowed, so an existing file at that path is replaced.
            If Settings.Instance.DBConnectionType = "PG" Then
                PgUtilsWorker.MakeBackup(_tempDbPath)
            Else
                File.Copy(Settings.Instance.AConnectedDBPath, _tempDbPath, True)
            End If
            _progress += progressStep
        Catch ex As Exception
            Throw New Exception(String.Format("Ошибка при копировании базы во временную базу '{0}'", _tempDbPath), ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True at once for connections that are not PostgreSQL. For PostgreSQL it checks
    ''' pg_dump and then pg_restore in the configured tools folder against the server version. A
    ''' missing tool, or a failure to read the server version, is rethrown with a clearer message. A
    ''' version mismatch logs both versions, shows a warning and returns False, so RunUpdate does
    ''' nothing.
    ''' </summary>
    Private Function CheckPgUtils() As Boolean
        If (GetConnectionType(g_Connection) = DBConnectionType.PostgreSQL) Then
            Try
                PgUtilsWorker.CheckPostgresServerAndUtilVersions(g_Connection, Path.Combine(Settings.Instance.PgUtilsDir, "pg_dump.exe"))
            Catch ex As IO.FileNotFoundException
                ' The original exception is kept as the inner exception, so the log written by
                ' OnDoWork still shows the real cause.
                Throw New IO.FileNotFoundException(
                    "Файл утилиты резервного копирования pg_dump не был найден в папке pg_utils", ex)
            Catch ex As BOException
                Throw New BOException("Произошла ошибка при получении версии сервера базы данных PostgreSQL", ex)
            Catch ex As ServerVersionMismatchException
                Log.InfoFormat("Версия сервера базы данных PostgreSQL выше чем версия утилиты резервного копирования")
                Log.InfoFormat("Версия сервера: {0}", PgUtilsWorker.GetDbServerVersion(g_Connection))
                Log.InfoFormat("Версия утилиты: {0}", PgUtilsWorker.GetBackupUtilVersion())
                Alert.Warning(Nothing,
                    "Версия сервера базы данных PostgreSQL выше чем версия утилиты резервного копирования pg_dump, скачайте утилиту с официального сайта PostgreSQL и скопируйте в папку pg_utils по пути, где установлен Помощник Арбитражного Управляющего")
                ' Marks the run as cancelled in addition to returning False.
                Me._isCancelled = True
                Return False
            End Try

            ' pg_restore is checked only after pg_dump has passed, because any pg_dump problem has
            ' already returned or thrown above.
            Try
                PgUtilsWorker.CheckPostgresServerAndUtilVersions(g_Connection,
                    Path.Combine(Settings.Instance.PgUtilsDir, "pg_restore.exe"))
            Catch ex As IO.FileNotFoundException
                Throw New IO.FileNotFoundException(
                    "Файл утилиты восстановления из резервной копии pg_restore не был найден в папке pg_utils", ex)
            Catch ex As BOException
                Throw New BOException("Произошла ошибка при получении версии сервера базы данных PostgreSQL", ex)
            Catch ex As ServerVersionMismatchException
                Log.InfoFormat("Версия сервера базы данных PostgreSQL выше чем версия утилиты резервного копирования")
                Log.InfoFormat("Версия сервера: {0}", PgUtilsWorker.GetDbServerVersion(g_Connection))
                Log.InfoFormat("Версия утилиты: {0}", PgUtilsWorker.GetRestoreUtilVersion())
                Alert.Warning(Nothing,
                    "Версия сервера базы данных PostgreSQL выше чем версия утилиты восстановления из резервной копии pg_restore, скачайте утилиту с официального сайта PostgreSQL и скопируйте в папку pg_utils по пути, где установлен Помощник Арбитражного Управляющего")
                Return False
            End Try
        End If

        Return True
    End Function


    'обновление с текущей версии до последней
    Private Sub UpdateDatabase(ByVal progressStep As Integer, ByVal fromVersion As AMAVersion, ByVal toVersion As AMAVersion)
        ' Opens a fresh connection for the upgrade. For Access it opens the temp copy. For
        ' PostgreSQL it opens the configured database itself, so the PostgreSQL upgrade changes
        ' the live database. It then builds the release path and splits it into releases below
        ' 3.120, which run without a transaction, and releases from 3.120 on, which run in one
        ' transaction.
        Dim releases As List(Of VersionRelease)
        Dim connection As IDbConnection
        Dim oldReleases As List(Of VersionRelease)
        Dim newReleases As List(Of VersionRelease)
        Dim stepSize As Integer

        Try
            If Settings.Instance.DBConnectionType = "MA" Then
                DB.OpenMSAccessDataBaseConnection(_tempDbPath, True, True)
            Else
                OpenDatabaseConnectionBySettingsConfig(False)
            End If
        Catch ex As Exception
            ' A connection failure is wrapped here and ends the run. The Finally below does not
            ' cover it, because that Try starts after the connection is open.
            Throw New Exception("Не удалось подключиться к базе данных", ex)
        End Try

        ' Keeps a local reference to the connection opened above, so the Finally can still close
        ' it after the global has been cleared.
        connection = g_Connection

        Try

        ' PostgreSQL databases can only be upgraded from 3.120 on. Every release on the path is
        ' newer than fromVersion, so on PostgreSQL each one passes IsPgSupportedVersion and
        ' oldReleases stays empty.
        If GetConnectionType(connection) = DBConnectionType.PostgreSQL Then
            If Not Me.IsPgSupportedVersion(fromVersion.Version) Then
                Throw New Exception("Обновление базы данных PostgreSQL доступно c версии 3.12.0.0")
            End If
        End If

        ReportProgress(_progress, "Запуск обновления")

        ' Throws when some step of the chain has no next release. No script has run at that point,
        ' so the database is unchanged.
        releases = Me.GetUpdatePath(fromVersion, toVersion)

        oldReleases = New List(Of VersionRelease)
        newReleases = New List(Of VersionRelease)


        Dim release As VersionRelease
        ' The split is by version, not by position. The path is in ascending order, so every old
        ' release comes before every new one, and running the old list first keeps the overall
        ' order intact.
        For Each release In releases
            If Me.IsPgSupportedVersion(release.DBVersion.Version) Then
                newReleases.Add(release)
            Else
                oldReleases.Add(release)
            End If
        Next
        ' releases is never empty here. RunUpdate calls UpdateDatabase only when the current
        ' version is below the app version, and GetUpdatePath then either adds at least one
        ' release or throws. The \ operator divides as whole numbers and drops the remainder, so a
        ' budget of 70 over 4 releases gives 17.
        stepSize = progressStep \ releases.Count

            ' Old releases run first, and each of their statements takes effect on its own. A
            ' failure partway leaves the Access temp copy half upgraded; OnDoWork then deletes it,
            ' and the original file is never replaced.
            Me.UpdateWithoutTransaction(stepSize, oldReleases, connection)

            Me.UpdateWithTransaction(stepSize, newReleases, connection)

        Finally
            ' Always closes the upgrade connection and clears the global. The backup and replace
            ' steps in RunUpdate work on files only.
            CloseDatabaseConnection(connection)
            g_Connection = Nothing
        End Try
    End Sub

    Private Function IsPgSupportedVersion(ByVal version As System.Version) As Boolean
        ' Minor is compared as a number, so 3.120 and 3.130 pass while 3.110 and 3.99 fail. Any
        ' major version above 3, such as 4.0, passes.
        Return (((version.Major > 3) OrElse
                ((version.Major = 3) AndAlso
                 (version.Minor >= 120))))
    End Function

    ''' <summary>
    ''' Applies releases older than 3.120 one at a time with no transaction. For each release it
    ''' reports the target version, checks for cancel, runs the 2.74.2 pre-step, runs the release
    ''' script, and then runs the data migrations whose version test matches.
    ''' </summary>
    Private Sub UpdateWithoutTransaction(ByRef stepSize As Integer, ByVal releases As List(Of VersionRelease), ByVal connection As IDbConnection)
        Dim release As VersionRelease
        Try
            ' Reset at the start of each pass, so a later run on the shared instance can add
            ' Contact.shortname again.
            _addContactShortName = True

            For Each release In releases

                'вывод версии, на которую обновляется база данных
                ReportProgress(_progress, String.Format("Обновление базы данных до версии {0}", release.DBVersion.ToString))
                ' A cancel stops before the next script runs. Releases already applied stay in the
                ' Access temp copy, which RunUpdate then abandons without replacing the original.
                If Me.IsCancelled() Then
                    Exit Sub
                End If

                ' Runs before the release script, unlike every other migration in this loop. For
                ' the 2.74.2 release it therefore sees the schema exactly as the previous release
                ' left it.
                Me.UpdateTo2742(release.DBVersion.Version, connection)
                Me.ExecuteScript(connection, release.NameScript)

                ' This If chain picks at most one special case per release. The 2.x cases match on
                ' major and minor only. The 3.x cases also test the build. Build < 0 means the
                ' version was written with two parts, because System.Version sets Build to -1
                ' then. So 3.96 matches, while 3.96.0 and 3.96.1 do not.
                If release.DBVersion.Version.Major = 2 AndAlso release.DBVersion.Version.Minor = 16 Then
                    Log.Debug("Update assembly dates and times")
                    DBUpdate.AssemblyUpdate(connection)
                ElseIf release.DBVersion.Version.Major = 2 AndAlso release.DBVersion.Version.Minor = 45 Then
                    Log.Debug("Update item list photos")
                    DBUpdate.ItemListPhotoUpdate(connection)
                    Log.Debug("Update deptor info in managers")
                    DBUpdate.DeptorInfoUpdate(connection)
                ElseIf release.DBVersion.Version.Major = 2 AndAlso release.DBVersion.Version.Minor = 46 Then
                    Log.Debug("Update agenta text")
                    DBUpdate.AgendaTextUpdate(connection)
                ElseIf release.DBVersion.Version.Major = 2 AndAlso release.DBVersion.Version.Minor = 50 Then
                    Log.Debug("Move file storage")
                    ' This step receives the database folder rather than the connection.
                    DBUpdate.MoveFileStorage(_dbFolder)
                ElseIf (release.DBVersion.Version.Major = 2 AndAlso release.DBVersion.Version.Minor = 61) Then
                    DBUpdate.AccountTransactionUpdate()
                ElseIf release.DBVersion.Version.Major = 3 AndAlso release.DBVersion.Version.Minor = 96 AndAlso release.DBVersion.Version.Build < 0 Then
                    Me.UpdateAppointments(connection)

                    Me.UpdateMailTo396(release.DBVersion.Version, connection)
                ElseIf (release.DBVersion.Version.Major = 3 AndAlso release.DBVersion.Version.Minor = 97 AndAlso release.DBVersion.Version.Build = 0) Then
                    ' Receives neither the version nor the connection. The updater is built from
                    ' the current manager id in WorkspaceState.
                    Me.UpdateFederalAuctions()
                ElseIf release.DBVersion.Version.Major = 3 AndAlso release.DBVersion.Version.Minor = 110 AndAlso release.DBVersion.Version.Build < 0 Then
                    ' Each column helper guards itself with its own flag, so after one success its
                    ' columns are not attempted again on the shared instance.
                    Me.AddMailOutRussianPostColumns(release.DBVersion.Version, connection)

                    Me.AddMailRegistryRussianPostColumns(release.DBVersion.Version, connection)
                End If

                ' Each call below tests the release version itself and returns at once when it
                ' does not match. Adding a migration therefore means adding one call here with its
                ' own version test. Order matters when two calls match the same release:
                ' UpdateTo3941 runs before UpdateJsonTo3941, and UpdateJsonTo395 runs before
                ' UpdateTo3950.
                Me.UpdateTo2731(release.DBVersion.Version, connection)

                Me.UpdateTo2762(release.DBVersion.Version, connection)

                Me.UpdateTo3941(release.DBVersion.Version, connection)


                Me.UpdateTo2763(release.DBVersion.Version, connection)

                Me.UpdateTo3963(release.DBVersion.Version, connection)

                Me.UpdateTo3993(release.DBVersion.Version, connection)
                Me.UpdateJsonTo3941(release.DBVersion.Version, connection)

                Me.UpdateJsonTo395(release.DBVersion.Version, connection)

                Me.UpdateTo3950(release.DBVersion.Version, connection)

                Me.UpdateJsonTo3970(release.DBVersion.Version, connection)

                Me.UpdateActionDocumentsTo3970(release.DBVersion.Version, connection)

                Me.UpdateJsonTo3980(release.DBVersion.Version, connection)

                Me.UpdateManagerProceduresTo3980(release.DBVersion.Version, connection)

                Me.UpdateJsonTo3981(release.DBVersion.Version, connection)
                Me.MakeDebtorInnOptionalTo3990(release.DBVersion.Version, connection)

                Me.UpdateContactsTo3991(release.DBVersion.Version, connection)

                Me.UpdateMailReportStringTo3991(release.DBVersion.Version, connection)
                Me.UpdateAppointmentsTo3993(release.DBVersion.Version, connection)
                Me.UpdateManagerPasswordsTo3100(release.DBVersion.Version, connection)
                Me.UpdateCourtDocumentsTo31002(release.DBVersion.Version, connection)

                Me.UpdateBuildingSum(release.DBVersion.Version)

                Me.UpdateContactsTo3110(release.DBVersion.Version, connection)

                Me.UpdateTo31102(release.DBVersion.Version, connection)

                ' stepSize is the same for every release in both passes. With a step of 17 and
                ' four releases, progress goes 10, 27, 44, 61, 78.
                _progress += stepSize

            Next
        Catch ex As Exception
            Throw ex
        End Try


    End Sub

    ''' <summary>
    ''' Applies releases from 3.120 on. On PostgreSQL all of them, every migration and the
    ''' permission step share one ReadCommitted transaction, committed only after the last release,
    ''' so a failure or a cancel rolls back everything done through it. On Access the transaction
    ''' stays Nothing, and each statement takes effect at once in the temp copy.
    ''' </summary>
    Private Sub UpdateWithTransaction(ByRef stepSize As Integer, ByVal releases As List(Of VersionRelease), ByVal connection As IDbConnection)
        Dim release As VersionRelease
        Dim transaction As IDbTransaction = Nothing

        If (GetConnectionType(connection) = DBConnectionType.PostgreSQL) Then
            transaction = connection.BeginTransaction(IsolationLevel.ReadCommitted)
        End If

        Try
            For Each release In releases
                'вывод версии, на которую обновляется база данных
                ReportProgress(_progress, String.Format("Обновление базы данных до версии {0}", release.DBVersion.ToString))
                'обновление отменено пользователем
                If Me.IsCancelled() Then
                    If (transaction IsNot Nothing) Then
                        transaction.Rollback()
                    End If
                    Exit Sub
                End If

                'обновляем базу
                Me.ExecuteScript(connection, release.NameScript, transaction)

                ' From here each migration tests the release version itself. A name with no build
                ' in its version test matches Build -1 only. Each call receives the same
                ' transaction, which is Nothing on Access.
                Me.UpdateDebtorAccountsTo3130(release.DBVersion.Version, connection, transaction)
                Me.UpdateDebtorAccountsTo31302(release.DBVersion.Version, connection, transaction)
                Me.UpdateDataExchangeOptionsTo3130(release.DBVersion.Version, connection, transaction)
                Me.UpdateDocumentsTo3130(release.DBVersion.Version, connection, transaction)
                Me.UpdateTo31302(release.DBVersion.Version, connection, transaction)

                Me.UpdateJsonTo3140(release.DBVersion.Version, connection, transaction)

                Me.UpdateTo3140(release.DBVersion.Version, connection, transaction)
                Me.UpdateAppointmentsTo3140(release.DBVersion.Version, connection, transaction)

                Me.UpdateAccountsTo3130(release.DBVersion.Version, connection, transaction)
                Me.UpdateCourtsTo3140(release.DBVersion.Version, connection, transaction)
                Me.UpdateDebtorDebtAnalyseTo3150(release.DBVersion.Version, connection, transaction)
                Me.UpdateDebtorDebtAnalyseTo31501(release.DBVersion.Version, connection, transaction)
                Me.UpdateAccountsTo3180(release.DBVersion.Version, connection, transaction)
                Me.RenameDebtorInfoTo3180(release.DBVersion.Version, connection, transaction)
                Me.UpdateDataExchangeOptionsTo3190(release.DBVersion.Version, connection, transaction)
                Me.UpdateJsonTo3190(release.DBVersion.Version, connection, transaction)
                Me.UpdateAccountTransactionsTo3200(release.DBVersion.Version, connection, transaction)
                Me.UpdateItemListTo3200(release.DBVersion.Version, connection, transaction)
                Me.UpdateDebtorDebtTo3200(release.DBVersion.Version, connection, transaction)
                Me.UpdateMailRegistryTo3200(release.DBVersion.Version, connection, transaction)
                Me.UpdateItemGroupsTo3210(release.DBVersion.Version, connection, transaction)
                Me.UpdatePersonalItemsTo3210(release.DBVersion.Version, connection, transaction)
                Me.UpdateAccountsTo3210(release.DBVersion.Version, connection, transaction)
                Me.UpdateAccountTransactionsTo3210(release.DBVersion.Version, connection, transaction)
                Me.UpdateDebtorAccountsTo3210(release.DBVersion.Version, connection, transaction)
                Me.CheckAccountsTo3220(release.DBVersion.Version, connection, transaction)
                Me.UpdateMailTo3220(release.DBVersion.Version, connection, transaction)
                Me.RemoveUndefinedPersonalItemsTo3220(release.DBVersion.Version, connection, transaction)
                Me.UpdateMortgageeTo3220(release.DBVersion.Version, connection, transaction)
                Me.UpdateWorkersTo3220(release.DBVersion.Version, connection, transaction)
                Me.UpdateMeetingsTo3220(release.DBVersion.Version, connection, transaction)
                Me.UpdateDebtorDebtTo3220(release.DBVersion.Version, connection, transaction)
                ' Also receives the release date and the g_IsProPlus flag.
                ' UpdateAppointmentsTo32301 and UpdateManagerDebtorsTo3250 also depend on that
                ' flag.
                Me.UpdateAppointmentsAssigneeTo3230(release.DBVersion.Version, connection, transaction, release.DateRelease, OBVEVO.Common.Common.g_IsProPlus)
                Me.UpdateItemListTo3230(release.DBVersion.Version, connection, transaction)
                Me.UpdateDebtorsDebtTo3230(release.DBVersion.Version, connection, transaction)
                Me.UpdateDataExchangeOptionsTo3230(release.DBVersion.Version, connection, transaction)
                Me.UpdateCourtDocumentsTo3230(release.DBVersion.Version, connection, transaction)
                Me.UpdateMortgageeTo32301(release.DBVersion.Version, connection, transaction)
                Me.UpdateAppointmentsTo32301(release.DBVersion.Version, connection, transaction, OBVEVO.Common.Common.g_IsProPlus)
                Me.UpdateCreditorClaimsTo3240(release.DBVersion.Version, connection, transaction)
                Me.UpdateDebtorsDebtTo3250(release.DBVersion.Version, connection, transaction)
                Me.UpdateManagerDebtorsTo3250(release.DBVersion.Version, connection, transaction)
                Me.UpdateDataExchangeOptionsTo3250(release.DBVersion.Version, connection, transaction)
                Me.UpdateManagerProceduresTo3260(release.DBVersion.Version, connection, transaction)
                Me.UpdateDebtorDebtTo3260(release.DBVersion.Version, connection, transaction)
                Me.UpdateItemListTo3260(release.DBVersion.Version, connection, transaction)
                Me.UpdateMailTo3260(release.DBVersion.Version, connection, transaction)
                Me.UpdateContactRegionsTo3260(release.DBVersion.Version, connection, transaction)
                Me.CheckDebtorsDebtExactTo32601(release.DBVersion.Version, connection, transaction)
                Me.UpdateDebtorSpouseJsonTo3270(release.DBVersion.Version, connection, transaction)
                Me.UpdateReportSettingsTo3280(release.DBVersion.Version, connection, transaction)
                Me.UpdatePersonalPropertySaleTo3280(release.DBVersion.Version, connection, transaction)
                Me.UpdateCourtDocumentsTo32900(release.DBVersion.Version, connection, transaction)
                Me.UpdateManagerProceduresTo32900(release.DBVersion.Version, connection, transaction)


                'Обновление 32900 items
                OBVEVO.DBUpdate.ItemList.ItemList32901To3300.UpdateItemListTo3300(release.DBVersion.Version, connection, transaction)
                DBSchemaUpdate.DropIndexAndTableTo3300.UpdateDropIndexAndTableTo3300(release.DBVersion.Version, connection, transaction)
                OBVEVO.DBUpdate.ItemList.PersonalPropertyUpdateReason33001To4100.UpdateItemListPersonalItemTo4100(release.DBVersion.Version, connection, transaction)
                'Обновление dependentsJson в debtorJson
                DebtorUpdate.DebtorDependentsJsonTo4200.UpdateDetorDependentsTo4200(release.DBVersion.Version, connection, transaction)
                ManagerProcedureUpdate.ManagerProcedureTo43000.UpdateManagerProcedureTo43000(release.DBVersion.Version, connection, transaction)
                'Обновление NameNewLine
                DebtorUpdate.DebtorNameNewLineTo4400.UpdateDebtorNameNewLineTo4400(release.DBVersion.Version, connection, transaction)
                'Обновление NameNewLine КуртДокумент
                CourtDocumentsUpdate.CourtDocumentsUpdateTo4400.UpdateCourtDocumentsTo4400(release.DBVersion.Version, connection, transaction)

                MettingUpdate.AssemblyTo5100.UpdateAssemblyTo5100(release.DBVersion.Version, connection, transaction)
                MailUpdate.MailOutTo52002.UpdatePersonListJson(release.DBVersion.Version, connection, transaction)

                'Обновление FamilyJson
                DebtorFamily.MoveDebtorJsonToDebtorFamilyTo6300.
                    RunUpdate(release.DBVersion.Version, connection, transaction, AddressOf ReportMessage)
                DebtorFamily.MoveDependentsHeirsToDebtorFamilyTo6400.RunUpdate(release.DBVersion.Version, connection, transaction)

                ' This is the same step as in UpdateWithoutTransaction.
                _progress += stepSize

            Next

            ' Permissions are updated once, after all releases, and only when the configured
            ' PostgreSQL user is a superuser; otherwise the step is skipped without a message. It
            ' uses the same transaction, so a failure here also rolls back the release changes.
            If GetConnectionType(connection) = DBConnectionType.PostgreSQL Then
                Dim pgUser = Settings.Instance.PGDBUser
                If BO.PGPermissionsBO.IsSuperuser(connection, pgUser, transaction) Then
                    ReportProgress(_progress, "Обновление прав на работу с объектами базы данных")
                    Me.UpdatePgPermissions(connection, transaction)
                End If
            End If
            ' On PostgreSQL, other connections see none of the changes until this commit, because
            ' of the ReadCommitted transaction.
            If transaction IsNot Nothing Then transaction.Commit()
        Catch ex As Exception
            ' Throw with no argument rethrows the same exception with its stack trace, which
            ' OnDoWork then logs.
            If transaction IsNot Nothing Then transaction.Rollback()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Reads an embedded SQL script in code page 1251 and runs it one statement at a time. Lines
    ''' are trimmed, and lines starting with -- are skipped. The rest are joined with single spaces
    ''' until a line ends with a semicolon, and that joined text is one statement. Each statement
    ''' passes through UpdateActionDocuments and the account category check before it runs.
    ''' </summary>
    Private Sub ExecuteScript(ByVal connection As IDbConnection, ByVal scriptName As String, Optional transaction As IDbTransaction = Nothing)
        If (GConnectionType = DBConnectionType.PostgreSQL) Then
            ' The PostgreSQL variant of a script is chosen by inserting -pg before the extension,
            ' so a.sql becomes a-pg.sql. The name must contain .sql: otherwise IndexOf returns -1
            ' and Insert throws.
            scriptName = scriptName.Insert(scriptName.IndexOf(".sql"), "-pg")
        End If

        Dim stringReader As StreamReader
        Dim line As String
        ' Counts the lines read so far, starting at 1. When a statement fails, the error therefore
        ' names the line on which that statement ended.
        Dim lineNumber As Integer = 1
        Dim isMlti As Boolean = False
        Dim scriptString As String = ""
        stringReader =
            New StreamReader(GetScriptStream(scriptName), Encoding.GetEncoding(1251))

        Dim updateaAcctntCtgryID As New AccountCategoryUpdate.AccountCategoryIdUpdate
        Try
            Do While Not stringReader.EndOfStream
                line = stringReader.ReadLine.Trim
                ' Once a statement has begun, a blank line is kept and adds one more space. For
                ' example, lines A and B with a blank line between them join as A, two spaces, B.
                If isMlti OrElse line <> "" Then
                    ' Only lines that begin with -- are dropped, and this holds even in the middle
                    ' of a statement. A -- comment after SQL on the same line stays in the
                    ' statement text.
                    If Not line.StartsWith("--") Then
                        If Not isMlti Then
                            isMlti = True
                        End If
                        If scriptString.Length > 0 Then
                            scriptString += " "
                        End If

                        scriptString += line
                        ' The semicolon must end the trimmed line. A semicolon followed by more
                        ' text on the same line does not close the statement.
                        If line.EndsWith(";") Then

                            ' Runs before the statement itself, so any rows it deletes are gone
                            ' before the statement executes.
                            UpdateActionDocuments(scriptString, connection, transaction)

                            ' Receives only the last line of the statement, not the whole joined
                            ' text.
                            If (updateaAcctntCtgryID.IsInsertAccountCategoryCommand(line)) Then updateaAcctntCtgryID.UpdateCategoryIdIfExist(line, connection, transaction)

                            ExecuteDBCommand(connection, scriptString, transaction)

                            scriptString = ""
                            isMlti = False
                        End If
                    End If
                End If

                lineNumber += 1
            Loop

            ' Runs a final statement whose last line had no semicolon. If it fails, lineNumber is
            ' one past the last line of the script.
            If (isMlti) Then ExecuteDBCommand(connection, scriptString, transaction)

        Catch ex As Exception
            ' Wraps any failure with the script name and line number. A missing resource is raised
            ' by GetScriptStream before this Try, so it is not wrapped.
            Throw New Exception(String.Format("Ошибка в обновлении {0} в строке {1}", scriptName, lineNumber),
                                ex)
        Finally
            ' Closing the reader also closes the resource stream beneath it.
            stringReader.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Inspects one statement before ExecuteScript runs it. It acts only on two exact forms that
    ''' touch ActionDocument: an UPDATE that changes document_id, and an INSERT of procedure, action
    ''' and document ids. Any other statement passes through untouched. Any error here, including a
    ''' GUID that will not parse, is wrapped once here and again by ExecuteScript with the line
    ''' number.
    ''' </summary>
    Private Sub UpdateActionDocuments(ByVal command As String, connection As IDbConnection, Optional transaction As IDbTransaction = Nothing)
        Try
            Dim guidPattern = String.Empty
            ' GUID literals differ by backend: PostgreSQL scripts quote them, and Access scripts
            ' wrap them in braces. The pattern is chosen from the live connection.
            If (GetConnectionType(connection) = DBConnectionType.PostgreSQL) Then _
                guidPattern = "\'[0-9a-fA-F]{8}-([0-9a-fA-F]{4}-){3}[0-9a-fA-F]{12}\'" Else _
                guidPattern = "\{[0-9a-fA-F]{8}-([0-9a-fA-F]{4}-){3}[0-9a-fA-F]{12}\}"

            Dim guidRegexPattern As New Regex(guidPattern)
            ' The patterns are case-sensitive. They allow exactly one whitespace character between
            ' words, with an optional one around = and after commas, so scripts must use this
            ' spelling. ExecuteScript joins lines with one space, so a statement broken over lines
            ' still matches as long as no blank line sits inside it.
            Dim updateAcntDocRegex As New Regex("UPDATE\sActionDocument\sSET\sdocument_id\s?=\s?" _
                                     & guidPattern & "\sWHERE\sdocument_id\s?=\s?" _
                                     & guidPattern & "\;")
            Dim insertAcntDocRegex As New Regex("INSERT\sINTO\sActionDocument\s?\(procedure_id\,\s?action_id\,\s?document_id\)\sVALUES\s\(" _
                                     & guidPattern & "\,\s?" _
                                     & guidPattern & "\,\s?" _
                                     & guidPattern & "\)\;")
            If updateAcntDocRegex.IsMatch(command) Then
                ' matches(0) is the first GUID in the text, which for this form is the value after
                ' SET, that is, the new document_id.
                Dim matches As MatchCollection = guidRegexPattern.Matches(command)
                ' Loads the rows that already hold that id and deletes those flagged custom. Rows
                ' that are not custom are kept.
                Dim ad = ActionDocumentBO.GetByDocumentId(New Guid(TrimGuid(matches(0).ToString())), transaction)
                If ad.ActionDocument.Count > 0 Then
                    For Each row As ActionDocumentDS.ActionDocumentRow In ad.ActionDocument
                        If row.custom Then
                            ActionDocumentsUpdate.ActionDocumentOperations.Delete(connection, transaction, row.document_id, row.procedure_id, row.action_id)
                        End If
                    Next
                End If
            ElseIf (insertAcntDocRegex.IsMatch(command)) Then
                ' The three GUIDs are read in the order they appear in the VALUES list. When the
                ' lookup finds a row, a delete is issued before the INSERT runs.
                Dim matches As MatchCollection = guidRegexPattern.Matches(command)
                Dim documentId As Guid = New Guid(TrimGuid(matches(0).ToString()))
                Dim procedureId As Guid = New Guid(TrimGuid(matches(1).ToString()))
                Dim actionId As Guid = New Guid(TrimGuid(matches(2).ToString()))
                If (ActionDocumentsUpdate.ActionDocumentOperations.GetByDocumentAndActionAndProcedure(connection, transaction, documentId, procedureId, actionId).ActionDocument.Count > 0) Then
                    ActionDocumentsUpdate.ActionDocumentOperations.Delete(connection, transaction, actionId, documentId, procedureId)
                End If
            End If
        Catch ex As Exception
            Throw New Exception("Ошибка при обновлении мероприятий", ex)
        End Try

    End Sub

    Private Function TrimGuid(value As String) As String
        ' Strips braces and single quotes from both ends only, so a literal written as {G} or as
        ' 'G' becomes G, which New Guid can parse.
        Return value.Trim("{"c, "}"c, "'"c)
    End Function

    ''' <summary>
    ''' Обновляем базу до версии 2.73.1
    ''' </summary>
    ''' <param name="version"></param>
    ''' <param name="connection"></param>
    Private Sub UpdateTo2731(ByVal version As System.Version, ByVal connection As IDbConnection)
        ' Matches only 2.73.1 exactly, after that release's script has run. The shortname column
        ' is added as Text(255) on Access or varchar(255) otherwise. A failure is only logged, so
        ' the JSON update still runs. Clearing _addContactShortName stops UpdateTo3950 from trying
        ' again in the same pass.
        If (version.Major = 2 AndAlso version.Minor = 73 AndAlso version.Build = 1) Then

            Try
                Dim text = CType(IIf(GConnectionType = DBConnectionType.MSAccess, "Text", "varchar"), String)
                Dim command = connection.CreateCommand()
                command.CommandText = String.Format("ALTER TABLE Contact ADD COLUMN shortname {0}(255)", text)
                command.ExecuteNonQuery()
            Catch ex As Exception
                Log.InfoFormat("Попытка добавить колонку shortname не удалась: {0}", ex)
            End Try

            _addContactShortName = False

            Dim jsonupd As New JsonUpdate.JsonUpdate272To273()

            jsonupd.Update(connection)
        End If
    End Sub

    ''' <summary>
    ''' Добавляем в исходящие колонки для почты России
    ''' </summary>
    ''' <param name="version"></param>
    ''' <param name="connection"></param>
    Private Sub AddMailOutRussianPostColumns(ByVal version As System.Version, ByVal connection As IDbConnection)
        ' Called only from the 3.110 branch of UpdateWithoutTransaction. All five ALTER TABLE
        ' commands are built first and then executed in order. If one fails, the remaining ones
        ' are skipped, the failure is only logged, and the flag stays True. Access gets Text,
        ' Integer and Currency columns; other backends get varchar, int and numeric(19,4).
        If Me._addMailOutColumns Then
            Try
                Dim textTableType As String = String.Empty
                Dim integerTableType As String = String.Empty
                Dim doubleTableType As String = String.Empty

                If GConnectionType = DBConnectionType.MSAccess Then
                    textTableType = "Text"
                    integerTableType = "Integer"
                    doubleTableType = "Currency"
                Else
                    textTableType = "varchar"
                    integerTableType = "int"
                    doubleTableType = "numeric (19,4)"
                End If


                Dim mailOutAddRussianPostIdColumn = connection.CreateCommand
                mailOutAddRussianPostIdColumn.CommandText =
                    String.Format("ALTER TABLE MailOut ADD COLUMN russian_post_id {0}(20);",
                        textTableType)
                Dim mailOutAddRussianPostShipmentAmountColumn = connection.CreateCommand
                mailOutAddRussianPostShipmentAmountColumn.CommandText =
                    String.Format("ALTER TABLE MailOut ADD COLUMN russian_post_shipment_amount {0};",
                        doubleTableType)
                Dim mailOutAddWeightColumn = connection.CreateCommand
                mailOutAddWeightColumn.CommandText =
                    String.Format("ALTER TABLE MailOut ADD COLUMN weight {0};",
                        integerTableType)
                Dim mailOutAddDeclaredAmount = connection.CreateCommand
                mailOutAddDeclaredAmount.CommandText =
                    String.Format("ALTER TABLE MailOut ADD COLUMN declared_amount {0};",
                        doubleTableType)
                Dim mailOutAddTypeEnvelope = connection.CreateCommand
                mailOutAddTypeEnvelope.CommandText =
                    String.Format("ALTER TABLE MailOut ADD COLUMN type_envelope {0}(5);",
                        textTableType)

                mailOutAddRussianPostIdColumn.ExecuteNonQuery()
                mailOutAddRussianPostShipmentAmountColumn.ExecuteNonQuery()
                mailOutAddWeightColumn.ExecuteNonQuery()
                mailOutAddDeclaredAmount.ExecuteNonQuery()
                mailOutAddTypeEnvelope.ExecuteNonQuery()

                ' Reached only when all five commands succeeded.
                Me._addMailOutColumns = False
            Catch ex As Exception
                Log.InfoFormat("Попытка добавить колонки для почты россии в исходящие не удалась: {0}", ex)
            End Try
        End If
    End Sub

    Private Sub AddMailRegistryRussianPostColumns(ByVal version As System.Version, ByVal connection As IDbConnection)
        ' Same pattern as AddMailOutRussianPostColumns for four MailRegistry columns. A failure
        ' skips the remaining commands, is only logged, and leaves the flag True.
        If Me._addMailRegistryColumns Then
            Try
                Dim textTableType As String = String.Empty
                Dim doubleTableType As String = String.Empty

                If GConnectionType = DBConnectionType.MSAccess Then
                    textTableType = "Text"
                    doubleTableType = "Currency"
                Else
                    textTableType = "varchar"
                    doubleTableType = "numeric (19,4)"
                End If

                Dim mailRegistryAddRussianPostIdColumn = connection.CreateCommand
                mailRegistryAddRussianPostIdColumn.CommandText =
                    String.Format("ALTER TABLE MailRegistry ADD COLUMN russian_post_id {0}(20);",
                        textTableType)

                Dim mailRegistryAddRussianPostBatchAmountColumn = connection.CreateCommand
                mailRegistryAddRussianPostBatchAmountColumn.CommandText =
                    String.Format("ALTER TABLE MailRegistry ADD COLUMN russian_post_batch_amount {0};",
                        doubleTableType)

                Dim mailRegistryAddRussianPostBatchNameColumn = connection.CreateCommand
                mailRegistryAddRussianPostBatchNameColumn.CommandText =
                    String.Format("ALTER TABLE MailRegistry ADD COLUMN russian_post_batch_name {0}(100);",
                        textTableType)

                Dim mailRegistryAddTypeNotificationColumn = connection.CreateCommand
                mailRegistryAddTypeNotificationColumn.CommandText =
                    String.Format("ALTER TABLE MailRegistry ADD COLUMN type_notification {0}(20);",
                        textTableType)

                mailRegistryAddRussianPostIdColumn.ExecuteNonQuery()
                mailRegistryAddRussianPostBatchAmountColumn.ExecuteNonQuery()
                mailRegistryAddRussianPostBatchNameColumn.ExecuteNonQuery()
                mailRegistryAddTypeNotificationColumn.ExecuteNonQuery()

                Me._addMailRegistryColumns = False
            Catch ex As Exception
                Log.InfoFormat("Попытка добавить колонки для почты россии в реестр не удалась: {0}", ex)
            End Try
        End If
    End Sub


    ''' <summary>
    ''' Обновляем базу до версии 2.74.2
    ''' </summary>
    ''' <param name="version"></param>
    ''' <param name="connection"></param>
    Private Sub UpdateTo2742(ByVal version As System.Version, ByVal connection As IDbConnection)
        ' Exact match on 2.74.2. UpdateWithoutTransaction calls it before that release's script
        ' runs.
        If (version.Major = 2 AndAlso version.Minor = 74 AndAlso version.Build = 2) Then

            Dim updateTo2742 As New Update2741To2742
            updateTo2742.Update(connection)
        End If

    End Sub
    ''' <summary>
    ''' Обновляем базу до версии 2.76.2
    ''' </summary>
    ''' <param name="version"></param>
    ''' <param name="connection"></param>
    Private Sub UpdateTo2762(ByVal version As System.Version, ByVal connection As IDbConnection)
        ' Exact match on 2.76.2. The JSON update runs on the connection with no transaction.
        If (version.Major = 2 AndAlso version.Minor = 76 AndAlso version.Build = 2) Then
            Dim jsonupd As New JsonUpdate.JsonUpdate2761To2762()

            jsonupd.Update(connection)
        End If

    End Sub
    ''' <summary>
    ''' Обновляем базу до версии 3.97 json
    ''' </summary>
    ''' <param name="version"></param>
    ''' <param name="connection"></param>
    Private Sub UpdateJsonTo3970(ByVal version As System.Version, ByVal connection As IDbConnection)
        ' Build = 0 matches only a release recorded with three parts as 3.97.0. A release recorded
        ' as 3.97 has Build -1 and is skipped. UpdateActionDocumentsTo3970 and the federal
        ' auctions branch use the same test.
        If (version.Major = 3 AndAlso version.Minor = 97 AndAlso version.Build = 0) Then

            Dim jsonupd As New JsonUpdate.JsonUpdate3963To3970()

            jsonupd.Update(connection)
        End If
    End Sub

    Private Sub UpdateJsonTo3980(ByVal version As System.Version, ByVal connection As IDbConnection)
        ' 3.98.0 is matched here, and 3.98.1 by UpdateJsonTo3981. In a pass that covers both
        ' releases, each update runs once, on its own release.
        If (version.Major = 3 AndAlso version.Minor = 98 AndAlso version.Build = 0) Then

            Dim jsonupd As New JsonUpdate.JsonUpdate3972To3980()

            jsonupd.Update(connection)
        End If
    End Sub

    Private Sub UpdateJsonTo3981(ByVal version As System.Version, ByVal connection As IDbConnection)
        If (version.Major = 3 AndAlso version.Minor = 98 AndAlso version.Build = 1) Then

            Dim jsonupd As New JsonUpdate.JsonUpdate3980To3981()

            jsonupd.Update(connection)
        End If
    End Sub

    Private Sub UpdateTo3941(ByVal version As System.Version, ByVal connection As IDbConnection)
        ' Runs on the 3.94.1 release before UpdateJsonTo3941, which matches the same version.
        If (version.Major = 3 AndAlso version.Minor = 94 AndAlso version.Build = 1) Then

            Dim updateTo3941 As New Update394To3941

            updateTo3941.Update(connection)
        End If
    End Sub

    Private Sub UpdateAccountsTo3130(ByVal version As System.Version, ByVal connection As IDbConnection, ByVal transaction As IDbTransaction)
        ' Matches 3.130 written with two parts. In UpdateWithTransaction it runs after the other
        ' 3.130 migrations and after the 3.140 ones, because of its place in the call list.
        If version.Major = 3 AndAlso version.Minor = 130 AndAlso version.Build < 0 Then
            Dim update As New AccountUpdate.Update31201To3130
            update.Update(connection, transaction)
        End If
    End Sub


    ''' <summary>
    ''' Обновляем базу до версии 2.76.3
    ''' </summary>
    ''' <param name="version"></param>
    ''' <param name="connection"></param>
    Private Sub UpdateTo2763(ByVal version As System.Version, ByVal connection As IDbConnection)
        If (version.Major = 2 AndAlso version.Minor = 76 AndAlso version.Build = 3) Then

            Dim updateTo2763 As New Update2762To2763
            updateTo2763.Update(connection)
        End If
    End Sub
    ''' <summary>
    ''' Обновляем базу до версии 3.96.3
    ''' </summary>
    ''' <param name="version"></param>
    ''' <param name="connection"></param>
    Private Sub UpdateTo3963(ByVal version As System.Version, ByVal connection As IDbConnection)
        If (version.Major = 3 AndAlso version.Minor = 96 AndAlso version.Build = 3) Then
            Dim update = New Update3962To3963()
            update.Update(connection)
        End If
    End Sub

    Private Sub UpdateActionDocumentsTo3970(ByVal version As System.Version, ByVal connection As IDbConnection)
        If (version.Major = 3 AndAlso version.Minor = 97 AndAlso version.Build = 0) Then
            Dim update = New UpdateActionDocument3963To3970()
            update.Update(connection)
        End If
    End Sub

    ''' <summary>
    ''' Обновляем базу до версии 3.99.3
    ''' </summary>
    ''' <param name="version"></param>
    ''' <param name="connection"></param>
    Private Sub UpdateTo3993(ByVal version As System.Version, ByVal connection As IDbConnection)
        If (version.Major = 3 AndAlso version.Minor = 99 AndAlso version.Build = 3) Then

            Dim updateTo3993 As New Update3992To3993
            updateTo3993.Update(connection)
        End If
    End Sub


    Private Sub UpdateDebtorAccountsTo3130(ByVal version As System.Version, ByVal connection As IDbConnection, ByVal transaction As IDbTransaction)
        ' Four migrations share the two-part 3.130 test. They run in call order: debtor accounts,
        ' data exchange options, documents, and later accounts.
        If version.Major = 3 AndAlso version.Minor = 130 AndAlso version.Build < 0 Then
            Dim Update As New DeptorAccountUpdate.DeptorAccountUpdate
            Update.Update(connection, transaction)
        End If
    End Sub


    Private Sub UpdateDebtorAccountsTo31302(ByVal version As System.Version, ByVal connection As IDbConnection, ByVal transaction As IDbTransaction)
        ' Matches 3.130.2 only. On that release it runs before UpdateTo31302.
        If version.Major = 3 AndAlso version.Minor = 130 AndAlso version.Build = 2 Then
            Dim Update As New DeptorAccountUpdate.DeptorAccountUpdate31301To31302
            Update.Update(connection, transaction)
        End If
    End Sub

    Private Sub UpdateDataExchangeOptionsTo3130(ByVal version As System.Version, ByVal connection As IDbConnection, ByVal transaction As IDbTransaction)
        If version.Major = 3 AndAlso version.Minor = 130 AndAlso version.Build < 0 Then
            Dim Update As New UserDataExchangeOptionsUpdate.UserDataExchangeOptionsUpdate
            Update.Update(connection, transaction)
        End If
    End Sub

    Private Sub UpdateDocumentsTo3130(ByVal version As System.Version, ByVal connection As IDbConnection, ByVal transaction As IDbTransaction)
        If version.Major = 3 AndAlso version.Minor = 130 AndAlso version.Build < 0 Then
            Dim Update As New UpdateDocument31201To3130
            Update.Update(connection, transaction)
        End If
    End Sub

    Private Sub UpdateItemGroupsTo3210(ByVal version As System.Version, ByVal connection As IDbConnection, ByVal transaction As IDbTransaction)
        ' The two-part 3.210 release has four migrations, run in this order: item groups, personal
        ' items, accounts, account transactions. UpdateDebtorAccountsTo3210 matches 3.210.0
        ' instead.
        If version.Major = 3 AndAlso version.Minor = 210 AndAlso version.Build < 0 Then
            Dim Update As New ItemGroupUpdate.UpdateItemGroup3200To3210
            Update.Update(connection, transaction)
        End If
    End Sub


    ''' <summary>
    ''' Обновляем базу до версии 3.99.3
    ''' </summary>
    ''' <param name="version"></param>
    ''' <param name="connection"></param>
    Private Sub UpdateAppointmentsTo3993(ByVal version As System.Version, ByVal connection As IDbConnection)
        ' On the 3.99.3 release this runs after UpdateTo3993 and the other data steps that come
        ' earlier in the loop.
        If (version.Major = 3 AndAlso version.Minor = 99 AndAlso version.Build = 3) Then

            Dim updateTo3993 As New AppointmentUpdate.UpdateAppointments3992to3993
            updateTo3993.Update(connection)
        End If
    End Sub


    ''' <summary>
    ''' Обновляем базу до версии 3.94.1
    ''' </summary>
    ''' <param name="version"></param>
    ''' <param name="connection"></param>
    Private Sub UpdateJsonTo3941(ByVal version As System.Version, ByVal connection As IDbConnection)
        If (version.Major = 3 AndAlso version.Minor = 94 AndAlso version.Build = 1) Then
            Dim jsonupd As New JsonUpdate.JsonUpdate394To3941
            jsonupd.Update(connection)
        End If
    End Sub

    ''' <summary>
    ''' Обновляем базу до версии 3.95
    ''' </summary>
    ''' <param name="version"></param>
    ''' <param name="connection"></param>
    Private Sub UpdateJsonTo395(ByVal version As System.Version, ByVal connection As IDbConnection)
        If (version.Major = 3 AndAlso version.Minor = 95 AndAlso version.Build = 0) Then
            Dim jsonupd As New JsonUpdate.JsonUpdate3941To395
            jsonupd.Update(connection)
        End If
    End Sub

    ''' <summary>
    ''' Обновляем базу до версии 3.98.0
    ''' </summary>
    ''' <param name="version"></param>
    ''' <param name="connection"></param>
    Private Sub UpdateManagerProceduresTo3980(ByVal version As System.Version, ByVal connection As IDbConnection)
        If (version.Major = 3 AndAlso version.Minor = 98 AndAlso version.Build = 0) Then
            Dim update As New ManagerProcedureUpdate.ManagerProcedureUpdate()
            update.Update(connection)
        End If
    End Sub
    ''' <summary>
    ''' Обновляем базу до версии 3.99.0
    ''' </summary>
    ''' <param name="version"></param>
    ''' <param name="connection"></param>
    Private Sub MakeDebtorInnOptionalTo3990(ByVal version As System.Version, ByVal connection As IDbConnection)
        ' A failure of the column change is logged and swallowed, so the release continues with
        ' the remaining steps.
        If (version.Major = 3 AndAlso version.Minor = 99 AndAlso version.Build = 0) Then
            'INN_optional
            Dim update As New DebtorUpdate.DebtorUpdate
            Try
                update.MakeDebtorINNOptionalColumn(version, connection)
            Catch ex As Exception
                Log.InfoFormat("Попытка сделать поле ИНН у должника не удалось: {0}", ex)
            End Try
        End If
    End Sub

    Private Sub RenameDebtorInfoTo3180(ByVal version As System.Version, ByVal connection As IDbConnection, ByVal transaction As IDbTransaction)
        ' Build = -1 is the same test that other methods write as Build < 0: it matches a release
        ' recorded as 3.180.
        If (version.Major = 3 AndAlso version.Minor = 180 AndAlso version.Build = -1) Then
            'переименование deptorinfo в debtorinfo
            Dim update As New DebtorUpdate.DebtorInfoUpdate
            update.Update(connection, transaction)
        End If
    End Sub

    ''' <summary>
    ''' Обновляем базу до версии 3.99.1
    ''' </summary>
    ''' <param name="version"></param>
    ''' <param name="connection"></param>
    Private Sub UpdateContactsTo3991(ByVal version As System.Version, ByVal connection As IDbConnection)
        ' On the 3.99.1 release contacts are updated first; UpdateMailReportStringTo3991 then runs
        ' on the same release.
        If (version.Major = 3 AndAlso version.Minor = 99 AndAlso version.Build = 1) Then
            Dim Update As New ContactUpdate.ContactUpdate
            Update.Update(connection)
        End If
    End Sub

    ''' <summary>
    ''' Обновляем базу до версии 3.99.1
    ''' </summary>
    ''' <param name="version"></param>
    ''' <param name="connection"></param>
    Private Sub UpdateMailReportStringTo3991(ByVal version As System.Version, ByVal connection As IDbConnection)
        If (version.Major = 3 AndAlso version.Minor = 99 AndAlso version.Build = 1) Then
            Dim update = New MailUpdate.MailUpdateReportString()
            ' Receives the version text as well as the connection, as in UpdateMailTo396.
            update.Update(connection, version.ToString)
        End If
    End Sub

    ''' <summary>
    ''' Обновляем базу до версии 3.95.0
    ''' </summary>
    ''' <param name="version"></param>
    ''' <param name="connection"></param>
    Private Sub UpdateTo3950(ByVal version As System.Version, ByVal connection As IDbConnection)
        ' Adds shortname only when no earlier release in this pass has already tried. For example,
        ' a path through 2.73.1 to 3.95.0 tries once at 2.73.1 and skips here, while a path
        ' starting after 2.73.1 adds the column here. The JSON update below runs either way.
        If (version.Major = 3 AndAlso version.Minor = 95 AndAlso version.Build = 0) Then

            If (_addContactShortName) Then
                Try
                    Dim text As String = CType(IIf(GConnectionType = DBConnectionType.MSAccess, "Text", "varchar"),
                            String)
                    Dim command = connection.CreateCommand()
                    command.CommandText = String.Format("ALTER TABLE [Contact] ADD COLUMN shortname {0}(255)", text)
                    command.ExecuteNonQuery()
                Catch ex As Exception
                    Log.InfoFormat("Попытка добавить колонку shortname не удалась: {0}", ex)
                End Try

                _addContactShortName = False
            End If
            Dim jsonupd As New Update395To3950()
            jsonupd.Update(connection)
        End If
    End Sub

    ''' <summary>
    ''' Обновляем базу до версии 3.96
    ''' </summary>
    ''' <param name="version"></param>
    ''' <param name="connection"></param>
    Private Sub UpdateMailTo396(ByVal version As System.Version, ByVal connection As IDbConnection)

        ' Has no version test of its own. Its only caller is the two-part 3.96 branch in
        ' UpdateWithoutTransaction, after UpdateAppointments. It runs the reply, registry and
        ' report string updates in that order.
        Dim replyUpdate = New MailUpdate.MailReplyUpdate
        replyUpdate.Update(connection)

        Dim registryUpdate = New MailUpdate.MailRegistryUpdate
        registryUpdate.Update(connection)

        Dim repUpd = New MailUpdate.MailUpdateReportString
        repUpd.Update(connection, version.ToString)

    End Sub

    Private Sub UpdateAppointments(ByVal connection As IDbConnection)
        ' Has no version test of its own; it runs only from the two-part 3.96 branch.
        Dim Update = New AppointmentUpdate.UpdateAppointments()
        Update.Update(connection)
    End Sub

    Private Sub UpdateFederalAuctions()
        ' Runs only from the 3.97.0 branch and works from the current manager id rather than from
        ' the connection.
        Dim updTo3981 = New FaUpdate.FaUpdater(WorkspaceState.CurrentManagerId)
        updTo3981.Update()
    End Sub

    ''' <summary>
    ''' Обновляем базу до версии 3.100
    ''' </summary>
    ''' <param name="version"></param>
    ''' <param name="connection"></param>
    Private Sub UpdateManagerPasswordsTo3100(ByVal version As System.Version, ByVal connection As IDbConnection)
        ' Matches 3.100 with two parts. System.Version compares minor as a number, so 3.100 sorts
        ' after 3.99 in the release path.
        If (version.Major = 3 AndAlso version.Minor = 100 AndAlso version.Build < 0) Then
            Dim Update = New ManagerUpdate.ManagerPasswordsUpdate()
            Update.Update(connection)
        End If
    End Sub

    ''' <summary>
    ''' Обновляем базу до версии 3.100.2
    ''' </summary>
    ''' <param name="version"></param>
    ''' <param name="connection"></param>
    Private Sub UpdateCourtDocumentsTo31002(ByVal version As System.Version, ByVal connection As IDbConnection)
        ' Matches 3.100.2 only, without a transaction because the release is older than 3.120.
        If (version.Major = 3 AndAlso version.Minor = 100 AndAlso version.Build = 2) Then
            Dim Update = New CourtDocumentsUpdate.CourtDocumentsUpdate
            Update.Update(connection)
        End If
    End Sub

    ''' <summary>
    ''' Обновляем базу до версии 3.230
    ''' </summary>
    ''' <param name="version"></param>
    ''' <param name="connection"></param>
    Private Sub UpdateCourtDocumentsTo3230(ByVal version As System.Version, ByVal connection As IDbConnection, ByVal transaction As IDbTransaction)
        ' One of several two-part 3.230 migrations. Court documents run after item list, debtors
        ' debt and data exchange options in UpdateWithTransaction.
        If (version.Major = 3 AndAlso version.Minor = 230 AndAlso version.Build < 0) Then
            Dim Update = New CourtDocumentsUpdate.CourtDocumentsUpdateTo3230
            Update.Update(connection, transaction)
        End If
    End Sub

    Private Sub UpdateMortgageeTo32301(ByVal version As System.Version, ByVal connection As IDbConnection, ByVal transaction As IDbTransaction)
        ' Matches 3.230.1. It runs before UpdateAppointmentsTo32301, which matches the same
        ' release.
        If (version.Major = 3 AndAlso version.Minor = 230 AndAlso version.Build = 1) Then
            Dim Update = New OBVEVO.DBUpdate.ItemList.PersonalPropertyUpdateMortgageeTo32301(connection,
                transaction)
            Update.Update()
        End If
    End Sub

    Private Sub UpdatePersonalPropertySaleTo3280(ByVal version As System.Version, ByVal connection As IDbConnection, ByVal transaction As IDbTransaction)
        ' Runs on the two-part 3.280 release, after UpdateReportSettingsTo3280.
        If (version.Major = 3 AndAlso version.Minor = 280 AndAlso version.Build < 0) Then
            Dim Update = New OBVEVO.DBUpdate.ItemList.PersonalPropertyUpdateSale2702To3280(connection,
                transaction)
            Update.Update()
        End If
    End Sub

    Private Sub UpdateCourtDocumentsTo32900(ByVal version As System.Version, ByVal connection As IDbConnection, ByVal transaction As IDbTransaction)
        ' Matches 3.290 with two parts, as does UpdateManagerProceduresTo32900, which runs
        ' immediately after it.
        If (version.Major = 3 AndAlso version.Minor = 290 AndAlso version.Build < 0) Then
            Dim Update = New CourtDocumentsUpdate.CourtDocumentsUpdateTo32900
            Update.UpdateTo32900(connection, transaction)
        End If
    End Sub

    Private Sub UpdateManagerProceduresTo32900(ByVal version As System.Version, ByVal connection As IDbConnection, ByVal transaction As IDbTransaction)
        If (version.Major = 3 AndAlso version.Minor = 290 AndAlso version.Build < 0) Then
            Dim update = New ManagerProcedureUpdate.ManagerProcedureTo32900(connection, transaction)
            update.Update()
        End If
    End Sub

    Private Sub UpdateBuildingSum(ByVal version As System.Version)
        ' Matches 3.110 and 3.110.2 but not 3.110.1. It receives the version only, not the
        ' connection.
        If (version.Major = 3 AndAlso version.Minor = 110) Then
            If version.Build < 0 OrElse version.Build = 2 Then
                Dim Update = New BuildingSumUpdate
                Update.Update(version)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Обновляем базу до версии 3.110
    ''' </summary>
    ''' <param name="version"></param>
    ''' <param name="connection"></param>
    Private Sub UpdateContactsTo3110(ByVal version As System.Version, ByVal connection As IDbConnection)
        ' Two-part 3.110 only. It runs after UpdateBuildingSum within the same release.
        If (version.Major = 3 AndAlso version.Minor = 110 AndAlso version.Build < 0) Then
            Dim Update = New ContactUpdate.Update31002To3110()
            Update.Update(connection)
        End If
    End Sub

    Private Sub UpdateTo31102(ByVal version As System.Version, ByVal connection As IDbConnection)
        ' Matches 3.110.2. On that release it runs after UpdateBuildingSum, which also matches
        ' 3.110.2.
        If version.Major = 3 AndAlso version.Minor = 110 AndAlso version.Build = 2 Then
            Dim Update = New Update31101To31102
            Update.Update(connection)
        End If
    End Sub

    ''' <summary>
    ''' Обновляем базу до версии 3.130.2
    ''' </summary>
    ''' <param name="version"></param>
    ''' <param name="connection"></param>
    Private Sub UpdateTo31302(ByVal version As System.Version, ByVal connection As IDbConnection, ByVal transaction As IDbTransaction)
        ' Matches 3.130.2 and runs after UpdateDebtorAccountsTo31302 on that release, inside the
        ' transaction.
        If version.Major = 3 AndAlso version.Minor = 130 AndAlso version.Build = 2 Then
            Dim Update = New Update31301To31302
            Update.Update(connection, transaction)
        End If
    End Sub

    Private Sub UpdateTo3140(ByVal version As System.Version, ByVal connection As IDbConnection, ByVal transaction As IDbTransaction)
        ' Runs on the two-part 3.140 release after UpdateJsonTo3140 and before the appointment and
        ' court updates.
        If version.Major = 3 AndAlso version.Minor = 140 AndAlso version.Build < 0 Then
            Dim Update = New Update31303To3140
            Update.Update(connection, transaction)
        End If
    End Sub

    Private Sub UpdateAppointmentsTo3140(ByVal version As System.Version, ByVal connection As IDbConnection, ByVal transaction As IDbTransaction)
        ' Unlike the other 3.140 migrations, this one also matches 3.140.1. A path through both
        ' releases therefore runs it twice, once on each release.
        If (version.Major = 3 AndAlso version.Minor = 140 AndAlso version.Build < 0) OrElse
            (version.Major = 3 AndAlso version.Minor = 140 AndAlso version.Build = 1) Then
            Dim Update = New AppointmentUpdate.UpdateAppointments31303to3140
            Update.Update(connection, transaction)
        End If
    End Sub
    ''' <summary>
    ''' Обновляем базу до версии 3.140
    ''' </summary>
    ''' <param name="version"></param>
    ''' <param name="connection"></param>
    Private Sub UpdateCourtsTo3140(ByVal version As System.Version, ByVal connection As IDbConnection, ByVal transaction As IDbTransaction)
        ' Two-part 3.140. It runs after the accounts step of 3.130 in the call list, but only on
        ' the 3.140 release.
        If version.Major = 3 AndAlso version.Minor = 140 AndAlso version.Build < 0 Then
            Dim Update = New ContactUpdate.CourtUpdate31303To3140
            Update.Update(connection, transaction)
        End If
    End Sub

    ''' <summary>
    ''' Обновляем базу до версии 3.150
    ''' </summary>
    ''' <param name="version"></param>
    ''' <param name="connection"></param>
    Private Sub UpdateDebtorDebtAnalyseTo3150(ByVal version As System.Version, ByVal connection As IDbConnection, ByVal transaction As IDbTransaction)
        ' Two-part 3.150. The 3.150.1 release is handled by UpdateDebtorDebtAnalyseTo31501, which
        ' runs next in the call list.
        If version.Major = 3 AndAlso version.Minor = 150 AndAlso version.Build < 0 Then
            Dim Update = New DebtorDebtUpdate.DebtorDebtUpdateAnalyse3140to3150
            Update.Update(connection, transaction)
        End If
    End Sub

    ''' <summary>
    ''' Обновляем базу до версии 3.150.1
    ''' </summary>
    ''' <param name="version"></param>
    ''' <param name="connection"></param>
    Private Sub UpdateDebtorDebtAnalyseTo31501(ByVal version As System.Version, ByVal connection As IDbConnection, ByVal transaction As IDbTransaction)
        If version.Major = 3 AndAlso version.Minor = 150 AndAlso version.Build = 1 Then
            Dim Update = New DebtorDebtUpdate.DebtorDebtUpdateAnalyse3150to31501
            Update.Update(connection, transaction)
        End If
    End Sub

    ''' <summary>
    ''' Обновляем базу до версии 3.180
    ''' </summary>
    ''' <param name="version"></param>
    ''' <param name="connection"></param>
    Private Sub UpdateAccountsTo3180(ByVal version As System.Version, ByVal connection As IDbConnection, ByVal transaction As IDbTransaction)
        ' Two-part 3.180. It runs before RenameDebtorInfoTo3180 on the same release.
        If (version.Major = 3 AndAlso version.Minor = 180 AndAlso version.Build < 0) Then
            Dim Update = New AccountUpdate.Update31701To3180()
            Update.Update(connection, transaction)
        End If
    End Sub

    ''' <summary>
    ''' Обновляем базу до версии 3.190
    ''' </summary>
    ''' <param name="version"></param>
    ''' <param name="connection"></param>
    Private Sub UpdateDataExchangeOptionsTo3190(ByVal version As System.Version, ByVal connection As IDbConnection, ByVal transaction As IDbTransaction)
        ' Both 3.190 migrations match the two-part version. Data exchange options run before the
        ' JSON update.
        If (version.Major = 3 AndAlso version.Minor = 190 AndAlso version.Build < 0) Then
            Dim Update = New UserDataExchangeOptionsUpdate.Update31801To31900
            Update.Update(connection, transaction)
        End If
    End Sub

    ''' <summary>
    ''' Обновляем базу до версии 3.190
    ''' </summary>
    ''' <param name="version"></param>
    ''' <param name="connection"></param>
    Private Sub UpdateJsonTo3190(ByVal version As System.Version, ByVal connection As IDbConnection, ByVal transaction As IDbTransaction)
        If (version.Major = 3 AndAlso version.Minor = 190 AndAlso version.Build < 0) Then
            Dim obj = New JsonUpdate.JsonUpdate31803To3190
            obj.Update(connection, transaction)
        End If
    End Sub


    ''' <summary>
    ''' Обновляем базу до версии 3.200
    ''' </summary>
    ''' <param name="version"></param>
    ''' <param name="connection"></param>
    Private Sub UpdateAccountTransactionsTo3200(ByVal version As System.Version, ByVal connection As IDbConnection, ByVal transaction As IDbTransaction)
        ' The two-part 3.200 release runs account transactions, item list, debtor debt and mail
        ' registry, in that order.
        If (version.Major = 3 AndAlso version.Minor = 200 AndAlso version.Build < 0) Then
            Dim Update = New AccountTransaction.AccountTransactionUpdate3190to3200()
            Update.Update(connection, transaction)
        End If
    End Sub

    ''' <summary>
    ''' Обновляем базу до версии 3.200
    ''' </summary>
    ''' <param name="version"></param>
    ''' <param name="connection"></param>
    Private Sub UpdateItemListTo3200(ByVal version As System.Version, ByVal connection As IDbConnection, ByVal transaction As IDbTransaction)
        If (version.Major = 3 AndAlso version.Minor = 200 AndAlso version.Build < 0) Then
            Dim Update = New OBVEVO.DBUpdate.ItemList.ItemListUpdate3190to3200()
            Update.Update(connection, transaction)
        End If
    End Sub

    ''' <summary>
    ''' Обновляем базу до версии 3.200
    ''' </summary>
    ''' <param name="version"></param>
    ''' <param name="connection"></param>
    Private Sub UpdateDebtorDebtTo3200(ByVal version As System.Version, ByVal connection As IDbConnection, ByVal transaction As IDbTransaction)
        If (version.Major = 3 AndAlso version.Minor = 200 AndAlso version.Build < 0) Then
            Dim Update = New DebtorDebt.DebtorDebtUpdate3190to3200()
            Update.Update(connection, transaction)
        End If
    End Sub

    ''' <summary>
    ''' Обновляем базу до версии 3.210
    ''' </summary>
    ''' <param name="version"></param>
    ''' <param name="connection"></param>
    Private Sub UpdatePersonalItemsTo3210(ByVal version As System.Version, ByVal connection As IDbConnection, ByVal transaction As IDbTransaction)
        If (version.Major = 3 AndAlso version.Minor = 210 AndAlso version.Build < 0) Then
            Dim Update = New OBVEVO.DBUpdate.ItemList.PersonalItemToItemList3200To3210()
            Update.Update(connection, transaction)
        End If
    End Sub

    ''' <summary>
    ''' Обновляем базу до версии 3.140
    ''' </summary>
    ''' <param name="version"></param>
    ''' <param name="connection"></param>
    Private Sub UpdateJsonTo3140(ByVal version As System.Version, ByVal connection As IDbConnection, ByVal transaction As IDbTransaction)
        ' Two-part 3.140 only. It is the first 3.140 migration in the call list.
        If (version.Major = 3 AndAlso version.Minor = 140 AndAlso version.Build < 0) Then
            Dim obj = New JsonUpdate.JsonUpdate31303To3140
            obj.Update(connection, transaction)
        End If
    End Sub

    ''' <summary>
    ''' Обновляем базу до версии 3.200
    ''' </summary>
    ''' <param name="version"></param>
    ''' <param name="connection"></param>
    Private Sub UpdateMailRegistryTo3200(ByVal version As System.Version, ByVal connection As IDbConnection, ByVal transaction As IDbTransaction)
        If (version.Major = 3 AndAlso version.Minor = 200 AndAlso version.Build < 0) Then
            Dim Update = New MailUpdate.MailRegistryUpdate31901__3200()
            Update.Update(connection, transaction)
        End If
    End Sub

    ''' <summary>
    ''' Обновляем базу до версии 3.210
    ''' </summary>
    ''' <param name="version"></param>
    ''' <param name="connection"></param>
    Private Sub UpdateAccountTransactionsTo3210(ByVal version As System.Version, ByVal connection As IDbConnection, ByVal transaction As IDbTransaction)
        If (version.Major = 3 AndAlso version.Minor = 210 AndAlso version.Build < 0) Then
            Dim Update = New AccountTransaction.AccountTransactionUpdate3200to3210()
            Update.Update(connection, transaction)
        End If
    End Sub

    ''' <summary>
    ''' Обновляем базу до версии 3.210
    ''' </summary>
    ''' <param name="version"></param>
    ''' <param name="connection"></param>
    Private Sub UpdateAccountsTo3210(ByVal version As System.Version, ByVal connection As IDbConnection, ByVal transaction As IDbTransaction)
        If (version.Major = 3 AndAlso version.Minor = 210 AndAlso version.Build < 0) Then
            Dim Update = New AccountUpdate.AccountUpdate32001to32100
            Update.Update(connection, transaction)
        End If
    End Sub

    ''' <summary>
    ''' Обновляем базу до версии 3.210.0 DebtorAccountJson Changes
    ''' </summary>
    ''' <param name="version"></param>
    ''' <param name="connection"></param>
    Private Sub UpdateDebtorAccountsTo3210(ByVal version As System.Version, ByVal connection As IDbConnection, ByVal transaction As IDbTransaction)
        ' Build = 0 matches only a release recorded as 3.210.0, not the two-part 3.210 that the
        ' other 3.210 migrations use. A non-empty result is reported as a warning listing the
        ' procedures and does not stop the update.
        If (version.Major = 3 AndAlso version.Minor = 210 AndAlso version.Build = 0) Then
            Dim coustomBankAccountDebtorsList As String = String.Empty
            Dim Update = New DeptorAccountUpdate.DebtorAccountUpdate3210to32100
            coustomBankAccountDebtorsList = Update.Update(connection, transaction)

            If (coustomBankAccountDebtorsList <> String.Empty) Then
                ReportProgress(_progress,
                    vbCrLf & "Внимание!" & vbCrLf & vbCrLf & "Были обнаружены движения денежных средств по счетам, где не указан банк. Пожалуйста, проверьте параметры счетов должников по следующим процедурам: " &
                    vbCrLf & vbCrLf & coustomBankAccountDebtorsList)

            End If
        End If
    End Sub

    ''' <summary>
    ''' Обновляем базу до версии 3.220
    ''' </summary>
    ''' <param name="version"></param>
    ''' <param name="connection"></param>
    Private Sub UpdateMailTo3220(ByVal version As System.Version, ByVal connection As IDbConnection, ByVal transaction As IDbTransaction)
        ' The two-part 3.220 release runs mail, undefined personal items removal, mortgagee,
        ' workers, meetings and debtor debt, in call order.
        If (version.Major = 3 AndAlso version.Minor = 220 AndAlso version.Build < 0) Then

            Dim mailUpdater = New MailUpdate.MailUpdate32103to3220()
            mailUpdater.Update(connection, transaction)
        End If
    End Sub

    ''' <summary>
    ''' Обновляем базу до версии 3.220 remove personal items from Categories
    ''' </summary>
    ''' <param name="version"></param>
    ''' <param name="connection"></param>
    Private Sub RemoveUndefinedPersonalItemsTo3220(ByVal version As System.Version, ByVal connection As IDbConnection, ByVal transaction As IDbTransaction)
        If (version.Major = 3 AndAlso version.Minor = 220 AndAlso version.Build < 0) Then
            Dim Update = New OBVEVO.DBUpdate.ItemList.PersonalItemRemoveUndefined32103To32200
            Update.Update(connection, transaction)
        End If
    End Sub

    ''' <summary>
    ''' Обновляем базу до версии 3.220
    ''' </summary>
    ''' <param name="version"></param>
    ''' <param name="connection"></param>
    Private Sub UpdateMortgageeTo3220(ByVal version As System.Version, ByVal connection As IDbConnection, ByVal transaction As IDbTransaction)
        If (version.Major = 3 AndAlso version.Minor = 220 AndAlso version.Build < 0) Then
            Dim Update = New OBVEVO.DBUpdate.ItemList.PersonalPropertyUpdateMortgagee32103To32200
            Update.Update(connection, transaction)
        End If
    End Sub


    ''' <summary>
    ''' Обновляем базу до версии 3.220
    ''' </summary>
    ''' <param name="version"></param>
    ''' <param name="connection"></param>
    Private Sub UpdateWorkersTo3220(ByVal version As System.Version, ByVal connection As IDbConnection, ByVal transaction As IDbTransaction)
        If (version.Major = 3 AndAlso version.Minor = 220 AndAlso version.Build < 0) Then

            Dim workerUpdater = New ContactUpdate.WorkerUpdate32104To3220()
            workerUpdater.Update(connection, transaction)
        End If
    End Sub

    ''' <summary>
    ''' Обновляем базу до версии 3.220
    ''' </summary>
    ''' <param name="version"></param>
    ''' <param name="connection"></param>
    Private Sub UpdateMeetingsTo3220(ByVal version As System.Version, ByVal connection As IDbConnection, ByVal transaction As IDbTransaction)
        If (version.Major = 3 AndAlso version.Minor = 220 AndAlso version.Build < 0) Then
            Dim metUpd = New MettingUpdate.MettingUpdate32104to3220()
            metUpd.Update(connection, transaction)
        End If
    End Sub

    ''' <summary>
    ''' Обновляем базу до версии 3.220
    ''' </summary>
    ''' <param name="version"></param>
    ''' <param name="connection"></param>
    Private Sub UpdateDebtorDebtTo3220(ByVal version As System.Version, ByVal connection As IDbConnection, ByVal transaction As IDbTransaction)
        If (version.Major = 3 AndAlso version.Minor = 220 AndAlso version.Build < 0) Then

            Dim obj = New DebtorDebt.DebtorDebtUpdate32104to3220()
            obj.Update(connection, transaction)
        End If
    End Sub

    ''' <summary>
    ''' Обновляем базу до версии 3.250
    ''' </summary>
    ''' <param name="version"></param>
    ''' <param name="connection"></param>
    Private Sub UpdateDebtorsDebtTo3250(ByVal version As System.Version, ByVal connection As IDbConnection, ByVal transaction As IDbTransaction)
        If (version.Major = 3 AndAlso version.Minor = 250 AndAlso version.Build < 0) Then
            Dim print As New DebtorDebt.DeptorsDebt3240To3250
            print.Update(connection, transaction)
        End If
    End Sub

    ''' <summary>
    ''' Обновляем базу до версии 3.250 Манагер Депторов JsonUpdate
    ''' </summary>
    ''' <param name="version"></param>
    ''' <param name="connection"></param>
    Private Sub UpdateManagerDebtorsTo3250(ByVal version As System.Version, ByVal connection As IDbConnection, ByVal transaction As IDbTransaction)
        ' Skipped whenever g_IsProPlus is set, whatever the version.
        If Not OBVEVO.Common.Common.g_IsProPlus AndAlso version.Major = 3 AndAlso version.Minor = 250 AndAlso version.Build < 0 Then
            Dim managerDebtorUpdater = New ManagerDeptorUpdate.ManagerDeptorUpdate3240__3250
            managerDebtorUpdater.Update(connection, transaction)
        End If
    End Sub

    Private Sub ReportMessage(ByVal message As String)
        ' Reports at the current percentage, so messages from other migrations do not move the
        ' progress value.
        ReportProgress(_progress, message)
    End Sub

    Private Sub CheckAccountsTo3220(ByVal version As System.Version, ByVal connection As IDbConnection, ByVal transaction As IDbTransaction)
        If (version.Major = 3 AndAlso version.Minor = 220) Then
            If (version.Build < 0) Then
            End If
        End If
    End Sub

    Private Sub UpdateAppointmentsAssigneeTo3230(ByVal version As System.Version, ByVal connection As IDbConnection, ByVal transaction As IDbTransaction, ByVal dateRelease As Date, ByVal isProPlus As Boolean)
        ' Receives the release date of the matched release and the g_IsProPlus flag from
        ' UpdateWithTransaction.
        If version.Major = 3 AndAlso version.Minor = 230 AndAlso version.Build < 0 Then
            Dim Update = New AppointmentUpdate.UpdateAppointmentsAssigneeAndHistories32300(dateRelease, isProPlus)
            Update.Update(connection, transaction)
        End If
    End Sub

    Private Sub UpdateAppointmentsTo32301(ByVal version As System.Version, ByVal connection As IDbConnection, ByVal transaction As IDbTransaction, ByVal isProPlus As Boolean)
        If version.Major = 3 AndAlso version.Minor = 230 AndAlso version.Build = 1 Then
            Dim Update = New AppointmentUpdate.UpdateAppointments32300to32301(isProPlus)
            Update.Update(connection, transaction)
        End If
    End Sub

    ''' <summary>
    ''' Обновляем базу до версии 3.230
    ''' </summary>
    ''' <param name="version"></param>
    ''' <param name="connection"></param>
    Private Sub UpdateItemListTo3230(ByVal version As System.Version, ByVal connection As IDbConnection, ByVal transaction As IDbTransaction)
        ' The migration returns text that lists the debtors it changed. When that text is not
        ' empty, a multi-line notice is built around it and reported as one progress message, and
        ' the update goes on.
        If (version.Major = 3 AndAlso version.Minor = 230 AndAlso version.Build < 0) Then
            Dim Update = New OBVEVO.DBUpdate.ItemList.ItemListTo32300(connection, transaction)
            Dim itemListTo32300Update As String = Update.Update()
            If (Not String.IsNullOrEmpty(itemListTo32300Update)) Then
                Dim stringBuilder = New StringBuilder()
                stringBuilder.AppendLine()
                stringBuilder.AppendLine(
                    "В объектах конкурсной массы было заполнено поле ""Местоположение объекта"" по следующим должникам:")
                stringBuilder.Append(itemListTo32300Update)
                stringBuilder.AppendLine(".")
                stringBuilder.AppendLine("Подробнее смотрите по адресу: https://help.vendor.example/ama.php?id=10")
                ReportProgress(_progress, stringBuilder.ToString())
            End If
        End If
    End Sub

    Private Sub UpdateDebtorsDebtTo3230(ByVal version As System.Version, ByVal connection As IDbConnection, ByVal transaction As IDbTransaction)
        If (version.Major = 3 AndAlso version.Minor = 230 AndAlso version.Build < 0) Then
            Dim Update = New DebtorDebt.DeptorsDebtTo32300(connection, transaction)
            Update.Update()
        End If
    End Sub

    Private Sub UpdateDataExchangeOptionsTo3230(ByVal version As System.Version, ByVal connection As IDbConnection, ByVal transaction As IDbTransaction)
        If (version.Major = 3 AndAlso version.Minor = 230 AndAlso version.Build < 0) Then
            Dim Update = New UserDataExchangeOptionsUpdate.DataExchangeTo32300(connection, transaction)
            Update.Update()
        End If
    End Sub

    Private Sub UpdateCreditorClaimsTo3240(ByVal version As System.Version, ByVal connection As IDbConnection, ByVal transaction As IDbTransaction)
        If (version.Major = 3 AndAlso version.Minor = 240 AndAlso version.Build < 0) Then
            Dim Update = New CreditorClaimUpdate.CreditorClaimUpdate32301to3240
            Update.Update(connection, transaction)
        End If
    End Sub

    Private Sub UpdateDataExchangeOptionsTo3250(ByVal version As System.Version, ByVal connection As IDbConnection, ByVal transaction As IDbTransaction)
        If (version.Major = 3 AndAlso version.Minor = 250 AndAlso version.Build < 0) Then
            Dim Update = New UserDataExchangeOptionsUpdate.DataExchangeTo32500(connection, transaction)
            Update.Update()
        End If
    End Sub

    Private Sub UpdateManagerProceduresTo3260(ByVal version As System.Version, ByVal connection As IDbConnection, ByVal transaction As IDbTransaction)
        If (version.Major = 3 AndAlso version.Minor = 260 AndAlso version.Build < 0) Then
            Dim Update = New ManagerProcedureUpdate.ManagerProcedureTo32600()
            Update.Update(connection, transaction)
        End If
    End Sub

    Private Sub UpdateDebtorDebtTo3260(ByVal version As System.Version, ByVal connection As IDbConnection, ByVal transaction As IDbTransaction)
        If (version.Major = 3 AndAlso version.Minor = 260 AndAlso version.Build < 0) Then
            Dim Update = New DebtorDebt.DebtorDebtTo3260()
            Update.Update(connection, transaction)
        End If
    End Sub

    Private Sub UpdateItemListTo3260(ByVal version As System.Version, ByVal connection As IDbConnection, ByVal transaction As IDbTransaction)
        If (version.Major = 3 AndAlso version.Minor = 260 AndAlso version.Build < 0) Then
            Dim Update = New OBVEVO.DBUpdate.ItemList.ItemListTo3260()
            Update.Update(connection, transaction)
        End If
    End Sub

    Private Sub UpdateMailTo3260(ByVal version As System.Version, ByVal connection As IDbConnection, ByVal transaction As IDbTransaction)
        If (version.Major = 3 AndAlso version.Minor = 260 AndAlso version.Build < 0) Then
            Dim Update = New MailUpdate.MailTo3260()
            Update.Update(connection, transaction)
        End If
    End Sub

    Private Sub UpdateContactRegionsTo3260(ByVal version As System.Version, ByVal connection As IDbConnection, ByVal transaction As IDbTransaction)
        If (version.Major = 3 AndAlso version.Minor = 260 AndAlso version.Build < 0) Then
            Dim Update = New ContactUpdate.ContactRegionsUpdateTo32600()
            Update.Update(connection, transaction)
        End If
    End Sub

    ''' <summary>
    ''' Проверяем суммы взыскания дебиторской задолженности (версия 3.260.1)
    ''' </summary>
    ''' <param name="version"></param>
    ''' <param name="connection"></param>
    ''' <param name="transaction"></param>
    Private Sub CheckDebtorsDebtExactTo32601(ByVal version As System.Version, ByVal connection As IDbConnection, ByVal transaction As IDbTransaction)
        ' Reports a warning block with an empty message before and after it. Names are joined with
        ' a comma, a line break and " - ", so names A and B print as " - A," and " - B" on two
        ' lines.
        If (version.Major = 3 AndAlso version.Minor = 260 AndAlso version.Build = 1) Then
            Dim Update As New DebtorDebt.DebtorsDebtExactWarningTo32601
            Dim managerProcedureNames = Update.GetWarningManagerProcedureNames(connection, transaction)
            If (managerProcedureNames.Any()) Then
                ReportProgress(_progress, String.Empty)
                ReportProgress(_progress, "ВНИМАНИЕ: Проверьте суммы взыскания дебиторской задолженности в разделе ""Конкурсная масса"" по следующим процедурам:")
                Dim strJoinDividerString = String.Format(",{0} - ", vbCrLf)
                ReportProgress(_progress, " - " & String.Join(strJoinDividerString, managerProcedureNames))
                ReportProgress(_progress, String.Empty)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Обновляем json в базе до версии 3.270
    ''' </summary>
    ''' <param name="version"></param>
    ''' <param name="connection"></param>
    Private Sub UpdateDebtorSpouseJsonTo3270(ByVal version As System.Version, ByVal connection As IDbConnection, ByVal transaction As IDbTransaction)
        ' Two-part 3.270, inside the transaction.
        If (version.Major = 3 AndAlso version.Minor = 270 AndAlso version.Build < 0) Then

            Dim spouseJsonUpdate = New DebtorUpdate.DebtorSpouseJsonTo32700()
            spouseJsonUpdate.Update(connection, transaction)
        End If
    End Sub

    ''' <summary>
    ''' Обновляем базу до версии 3.280
    ''' </summary>
    ''' <param name="version"></param>
    ''' <param name="connection"></param>
    Private Sub UpdateReportSettingsTo3280(ByVal version As System.Version, ByVal connection As IDbConnection, ByVal transaction As IDbTransaction)
        ' Sets every listed report section flag to the value of AdvancedVU: all True when it is
        ' set, all False otherwise. The flags are set through Settings.Instance, not through the
        ' connection.
        If (version.Major = 3 AndAlso version.Minor = 280 AndAlso version.Build < 0) Then

            If (Settings.Instance.AdvancedVU) Then
                OBVEVO.Common.Settings.Instance.ManReportNShowExpenseSection = True
                OBVEVO.Common.Settings.Instance.ManReportNShowCurrentClaimsSection = True
                OBVEVO.Common.Settings.Instance.ManReportNShowActionReportSection = True
                OBVEVO.Common.Settings.Instance.ManReportNShowCompleteMeetingsSection = True
                OBVEVO.Common.Settings.Instance.ManReportNShowOtherDataSection = True
                OBVEVO.Common.Settings.Instance.ManReportNShowSubsidiarySection = True

                OBVEVO.Common.Settings.Instance.ManReportKPShowCurrentClaimsSection = True
                OBVEVO.Common.Settings.Instance.ManReportKPShowActionReportSection = True
                OBVEVO.Common.Settings.Instance.ManReportKPShowCompleteMeetingsSection = True
                OBVEVO.Common.Settings.Instance.ManReportKPShowOtherDataSection = True

                OBVEVO.Common.Settings.Instance.ManReportRDShowExpenseSection = True
                OBVEVO.Common.Settings.Instance.ManReportRDShowActionReportSection = True
                OBVEVO.Common.Settings.Instance.ManReportRDShowCompleteMeetingsSection = True
                OBVEVO.Common.Settings.Instance.ManReportRDShowOtherDataSection = True

                OBVEVO.Common.Settings.Instance.ManReportRIShowActionReportSection = True
                OBVEVO.Common.Settings.Instance.ManReportRIShowCompleteMeetingsSection = True
                OBVEVO.Common.Settings.Instance.ManReportRIShowOtherDataSection = True
                OBVEVO.Common.Settings.Instance.ManReportRIShowLivingWageSection = True

                OBVEVO.Common.Settings.Instance.ManReportODShowCurrentClaimsSection = True
                OBVEVO.Common.Settings.Instance.ManReportODShowActionReportSection = True
                OBVEVO.Common.Settings.Instance.ManReportODShowCompleteMeetingsSection = True
                OBVEVO.Common.Settings.Instance.ManReportODShowOtherDataSection = True
            Else
                OBVEVO.Common.Settings.Instance.ManReportNShowExpenseSection = False
                OBVEVO.Common.Settings.Instance.ManReportNShowCurrentClaimsSection = False
                OBVEVO.Common.Settings.Instance.ManReportNShowActionReportSection = False
                OBVEVO.Common.Settings.Instance.ManReportNShowCompleteMeetingsSection = False
                OBVEVO.Common.Settings.Instance.ManReportNShowOtherDataSection = False
                OBVEVO.Common.Settings.Instance.ManReportNShowSubsidiarySection = False

                OBVEVO.Common.Settings.Instance.ManReportKPShowCurrentClaimsSection = False
                OBVEVO.Common.Settings.Instance.ManReportKPShowActionReportSection = False
                OBVEVO.Common.Settings.Instance.ManReportKPShowCompleteMeetingsSection = False
                OBVEVO.Common.Settings.Instance.ManReportKPShowOtherDataSection = False

                OBVEVO.Common.Settings.Instance.ManReportRDShowExpenseSection = False
                OBVEVO.Common.Settings.Instance.ManReportRDShowActionReportSection = False
                OBVEVO.Common.Settings.Instance.ManReportRDShowCompleteMeetingsSection = False
                OBVEVO.Common.Settings.Instance.ManReportRDShowOtherDataSection = False

                OBVEVO.Common.Settings.Instance.ManReportRIShowActionReportSection = False
                OBVEVO.Common.Settings.Instance.ManReportRIShowCompleteMeetingsSection = False
                OBVEVO.Common.Settings.Instance.ManReportRIShowOtherDataSection = False
                OBVEVO.Common.Settings.Instance.ManReportRIShowLivingWageSection = False

                OBVEVO.Common.Settings.Instance.ManReportODShowCurrentClaimsSection = False
                OBVEVO.Common.Settings.Instance.ManReportODShowActionReportSection = False
                OBVEVO.Common.Settings.Instance.ManReportODShowCompleteMeetingsSection = False
                OBVEVO.Common.Settings.Instance.ManReportODShowOtherDataSection = False
            End If
        End If
    End Sub

    Private Sub UpdatePgPermissions(ByVal connection As IDbConnection, ByVal transaction As IDbTransaction)
        ' Called once per run, after all releases, only when the configured user is a superuser.
        ' It uses the same transaction as the releases.
        Dim permissionup = New PGPermissionsUpdate.PermissionsUpdate()
        permissionup.Update(connection, transaction)

    End Sub


    'Выполняем sql запрос из строки в базе
    Private Sub ExecuteDBCommand(ByVal connection As IDbConnection, ByVal commandText As String, Optional transaction As IDbTransaction = Nothing)
        Dim command As IDbCommand
        ' Attaches the transaction only when one is given. On Access it stays Nothing, and the
        ' command runs on its own. The row count returned by ExecuteNonQuery is ignored.
        command = connection.CreateCommand
        command.CommandText = commandText
        If transaction IsNot Nothing Then
            command.Transaction = transaction
        End If
        command.ExecuteNonQuery()
    End Sub

    'копируем рабочую базу в папку Резервные копии
    Private Sub BackupDatabase(ByVal progressStep As Integer, ByVal backupFolder As String, ByVal sourcePath As String)
        ' Copies sourcePath into the backups folder, creating the folder if needed. The name is
        ' built from the current local time to the second, with the extension mdb for Access or
        ' backup otherwise. File.Copy is called without overwrite, so a second backup within the
        ' same second fails, and the error names the target path.
        ReportProgress(_progress, "Копирование старой базы данных в папку «Резервные копии»")
        Dim destDBName As String = ""
        Dim destDBExtension As String = CType(IIf(Settings.Instance.DBConnectionType = "MA", "mdb", "backup"), String)
        Dim currentDateTime As DateTime
        Try
            currentDateTime = DateTime.Now

            Dim fileName As String = String.Format("ama_{0}.{1}", currentDateTime.ToString("yyyy-MM-dd_HH-mm-ss"),
                destDBExtension)

            If Not Directory.Exists(backupFolder) Then
                Directory.CreateDirectory(backupFolder)
            End If

            destDBName = Path.Combine(backupFolder, fileName)
            File.Copy(sourcePath, destDBName)
            _progress += progressStep
        Catch ex As Exception
            Throw New Exception(String.Format("Ошибка при копировании старой базы в папку «Резервные копии» '{0}'",
                    destDBName),
                ex)
        End Try
    End Sub

    'перенос обновленной базы на место рабочей
    Private Sub ReplaceDatabaseWithTemp(ByVal progressStep As Integer)
        ' Overwrites the working Access file with the upgraded temp copy. It runs only after the
        ' backup, so the old contents already exist in the backups folder.
        ReportProgress(_progress, "Переносим обновленную базу на место старой")
        Try
            File.Copy(Me._tempDbPath, Settings.Instance.AConnectedDBPath, True)
            _progress += progressStep
        Catch ex As Exception
            Throw New Exception("Ошибка при переносе обновленной базы на место старой", ex)
        End Try
    End Sub

    Private Function GetScriptStream(ByVal scriptName As String) As Stream
        Dim resourceName As String = Nothing
        Dim stream As Stream = Nothing

        ' Takes the first resource of this assembly whose name ends with scriptName. A search for
        ' b.sql therefore also matches ab.sql, and when two names share the ending, the one listed
        ' first wins.
        For Each name As String In Me.GetType().Assembly.GetManifestResourceNames()
            If name.EndsWith(scriptName) Then
                resourceName = name
                Exit For
            End If
        Next

        If resourceName IsNot Nothing Then
            stream = Me.GetType().Assembly.GetManifestResourceStream(resourceName)
        End If

        ' Throws when no resource matched or it could not be opened, which ends the run through
        ' OnDoWork.
        If stream Is Nothing OrElse resourceName Is Nothing Then
            Throw New Exception(String.Format("Ошибка в программе. Не найден скрипт обновления {0}, обратитесь к разработчикам.",
                scriptName))
        End If

        Return stream
    End Function

    Private Function GetUpdatePath(ByVal fromVersion As AMAVersion, ByVal toVersion As AMAVersion) As List(Of VersionRelease)
        ' Walks the chain of releases from fromVersion. Each step takes the release that follows
        ' the current one in _versionReleases, until the version reaches toVersion or passes it.
        ' Example: a list of 3.120, 3.130, 3.130.2, 3.140, going from 3.120 to 3.140, gives 3.130,
        ' 3.130.2, 3.140. When fromVersion is not below toVersion the list is empty.
        Dim releases As New List(Of VersionRelease)

        Dim currentVersion As AMAVersion = fromVersion

        Do While currentVersion.Version < toVersion.Version
            Dim release As VersionRelease
            release = Me.FindNextRelease(currentVersion)
            ' A current version that is missing from the list, or that is last in it while still
            ' below toVersion, has no next release. The update stops before any change is made.
            If release Is Nothing Then
                Throw New Exception(String.Format(
                    "Ошибка в программе. Не найден скрипт обновления с версии {0}, обратитесь к разработчикам.",
                    currentVersion.ToString))
            End If

            releases.Add(release)
            currentVersion = release.DBVersion
        Loop
        Return releases
    End Function

    Private Function FindNextRelease(ByVal version As AMAVersion) As VersionRelease
        ' Scans the list in order. Once an entry equal to version has been seen, the first later
        ' entry with a different version is returned, so repeated entries for the same version are
        ' stepped over. Nothing is returned when version is absent or has no later entry. The
        ' result depends on list order only; nothing here sorts the list or compares for greater.
        Dim nextVersionFound As Boolean = False
        Dim i As Integer
        For i = 0 To Me._versionReleases.Count - 1
            If Me._versionReleases(i).DBVersion.Version = version.Version Then
                nextVersionFound = True
            End If

            If nextVersionFound AndAlso Me._versionReleases(i).DBVersion.Version <> version.Version Then
                Return Me._versionReleases(i)
            End If
        Next

        Return Nothing
    End Function


    Private Function IsCancelled() As Boolean
        ' Called at checkpoints on the worker thread. While RequestCancel has its dialog open, it
        ' blocks until Set, so the answer is already in _isCancelled when it is read. Otherwise it
        ' returns the flag at once.
        If (_isAskingCancel) Then
            _cancelWaitHandle.WaitOne()
        End If
        Return Me._isCancelled
    End Function

    ''' <summary>
    ''' Called from the UI thread while the worker runs. _isAskingCancel is raised before the dialog
    ''' so that a worker reaching a checkpoint waits for the answer. Set wakes the waiting worker.
    ''' A Set that found no waiter is cleared by the Reset at the start of the next request.
    ''' </summary>
    Public Function RequestCancel() As Boolean
        _cancelWaitHandle.Reset()
        _isAskingCancel = True
        _isCancelled = Alert.YesNo(Nothing, "Вы действительно хотите прервать процесс?")
        _isAskingCancel = False
        _cancelWaitHandle.Set()
        Return _isCancelled
    End Function

#Region " Messages "


    Private Sub LogUpdateStarted()
        ' Logs both versions and reports 0 percent, followed by an empty line.
        Log.InfoFormat("Update database started: from {0} to {1}", _currentVersion, _newVersion)
        ReportProgress(0, "Запуск обновления базы данных...")
        ReportProgress(0, "")
    End Sub


    Private Sub LogUpdateFinished()
        Log.InfoFormat("Update database finished. Version {0}", _newVersion)
        ' Reports 100 whatever the accumulated _progress was. On PostgreSQL, _progress stays at or
        ' below 90 because the replace step's 10 is never added.
        ReportProgress(100, "")
        ReportProgress(100, "Обновление базы данных завершено.")
    End Sub

    Private Sub LogUpdateError(ByVal message As String, ByVal exception As Exception)
        ' The log receives the full exception chain. The user sees only ex.Message, which is
        ' usually the wrapped message from the step that failed, followed by the warning that the
        ' database was not updated.
        Log.Error(message, exception)
        ReportProgress(100, "")
        ReportProgress(100, message)
        ReportProgress(100,
            "ВНИМАНИЕ! Произошла ошибка. База данных не обновлена!")
    End Sub

#End Region

#Region " Progress events "

    Protected Sub OnChangeStatus(ByVal status As Integer)
        ' RaiseEvent runs the handlers on the worker thread. ReportProgress, by contrast, is
        ' posted by BackgroundWorker to the context that started it, so ChangeStatus handlers that
        ' touch UI controls must marshal the call themselves.
        RaiseEvent ChangeStatus(Me, status)
    End Sub

#End Region

    ''' <summary>
    ''' status is 0 before the copy, 1 before the upgrade, 2 before the backup, and 3 after a
    ''' complete run.
    ''' </summary>
    Public Delegate Sub StatusChangedHandler(ByVal sender As Object, ByVal status As Integer)

End Class

End Namespace
