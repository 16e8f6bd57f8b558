' Upgrades the connected database from the version it reports to the version the application
' expects, running on a BackgroundWorker thread so stage text reaches listeners while the work
' goes on. OnDoWork calls RunUpdate, which checks the PostgreSQL dump and restore utilities, saves
' the database to a temporary file, applies each intermediate release in order, copies the
' pre-update data into a backup folder and, for Access only, copies the updated temporary file
' over the original. Each release runs its embedded SQL script through ExecuteUpdateScript and
' then a chain of helpers, each of which acts only for the exact release version it tests for.
' Releases below major 3 minor 120 run without a transaction. Later releases share one PostgreSQL
' transaction. Progress is one counter advanced by fixed step budgets: 10 for the copy, about 70
' for the update, 10 for the backup and 10 for the swap. A cancel request goes through a
' confirmation dialog, and worker-side checks wait for its answer.
Imports System.ComponentModel
Imports System.Threading
Imports OBVEVO.Data.CS.PGBackup
Imports OBVEVO.Data
Imports System.Text
Imports OBVEVO
Imports OBVEVO.DBUpdate
Imports System.Globalization
Imports System.Text.RegularExpressions
Namespace CreditorClaims
''' <summary>
''' Inherits BackgroundWorker so that OnDoWork runs off the UI thread. ReportProgress carries a
''' percent plus a text line as UserState. ChangeStatus, by contrast, is raised directly on
''' whichever thread calls OnChangeStatus.
''' </summary>
Public Class DatabaseUpdater

    Inherits BackgroundWorker

    Private Shared _instance As DatabaseUpdater

    Private Shared _log As log4net.ILog = log4net.LogManager.GetLogger(GetType(DatabaseUpdater))

    ''' <summary>
    ''' Creates the worker on first read and hands back the same object afterwards. The
    ''' constructor's snapshot of versions and paths is therefore taken once, at that first read.
    ''' </summary>
    Public Shared ReadOnly Property Instance As DatabaseUpdater
        Get
            If _instance Is Nothing Then
                _instance = New DatabaseUpdater()
            End If
            Return _instance
        End Get
    End Property

    ''' <summary>
    ''' Release list taken from the workspace. GetNextRelease scans it by position to find the entry
    ''' that follows a given version, so its order decides the update chain.
    ''' </summary>
    Private _versionReleases As List(Of Common.VersionRelease)
    ''' <summary>
    ''' Base folder for the temp file, the backup folder and the file-storage move at 2.50. For
    ''' Access it is the directory of the .mdb; for other connection types it is the configured
    ''' root.
    ''' </summary>
    Private _rootFolder As String
    Private _backupFolder As String
    ''' <summary>
    ''' Working copy path. For Access it is a plain file copy of the .mdb; for PostgreSQL it is a
    ''' pg_dump archive with a .backup extension. OnDoWork deletes it in its Finally block after
    ''' success, failure or skip.
    ''' </summary>
    Private _tempDbPath As String
    ''' <summary>
    ''' Filled once in the constructor and not refreshed. A second run on the same instance
    ''' therefore starts from the same version pair.
    ''' </summary>
    Private _fromVersion As Common.AMAVersion
    Private _toVersion As Common.AMAVersion
    ''' <summary>
    ''' Running percent. The copy, update, backup and replace steps add their budgets to it, and
    ''' every ReportProgress call during the releases passes its current value.
    ''' </summary>
    Private _progress As Integer
    ''' <summary>
    ''' Shared auto-reset event. IsCancelled blocks on it while the confirmation dialog is open, and
    ''' each Set in ConfirmCancel releases one waiting check.
    ''' </summary>
    Private Shared _waitHandle As EventWaitHandle = New AutoResetEvent(False)
    ''' <summary>
    ''' True only between the start and end of ConfirmCancel's dialog; IsCancelled waits on the
    ''' event only while this is set.
    ''' </summary>
    Private _isWaitingConfirm As Boolean = False
    ''' <summary>
    ''' Set by a confirmed cancel or by a pg_dump version mismatch. RunUpdate clears it at the start
    ''' of each run, before the utility check.
    ''' </summary>
    Private _isCancelled As Boolean = False
    ''' <summary>
    ''' Shared flag linking the two steps that add Contact.shortname. The pre-3.120 loop resets it
    ''' to True. The 2.73.1 step clears it, so the 3.95.0 step in the same run skips its own ALTER.
    ''' </summary>
    Private Shared _needAddShortname As Boolean = True
    ''' <summary>
    ''' Cleared only after all five MailOut columns are added. A failure leaves it True, so a later
    ''' matching release on the same instance tries again; the same holds for the registry flag
    ''' below.
    ''' </summary>
    Private _needAddMailOutColumns As Boolean = True
    Private _needAddMailRegistryColumns As Boolean = True

    Public Shared Function GetConnectedDbVersion() As Common.AMAVersion
        Return WorkspaceState.ConnectedDBVersion
    End Function

    Public Shared Function GetAppDbVersion() As Common.AMAVersion
        Return WorkspaceState.DBVersionApp
    End Function

    ''' <summary>
    ''' Compares System.Version values in full, so 3.130 and 3.130.0 count as different, because
    ''' their Build values are -1 and 0.
    ''' </summary>
    Public Shared Function IsDatabaseUpToDate() As Boolean
        Return GetAppDbVersion.Version = GetConnectedDbVersion.Version
    End Function

    ''' <summary>
    ''' True only when the database is older. If the database is newer than the application, both
    ''' this and IsDatabaseUpToDate return False.
    ''' </summary>
    Public Shared Function IsDatabaseBehindApp() As Boolean
        Return (GetConnectedDbVersion.Version < GetAppDbVersion.Version)
    End Function

    ''' <summary>
    ''' p1 is the stage code RunUpdate raises: 0 while copying, 1 while updating, 2 while backing up
    ''' and 3 when the run ends without a cancel.
    ''' </summary>
    Public Delegate Sub StatusChangedHandler(ByVal sender As Object, ByVal p1 As Integer)

    Public Event ChangeStatus As StatusChangedHandler

    ''' <summary>
    ''' True only while OnDoWork runs. It is set before any work and cleared in the Finally block,
    ''' so callers see False after success, failure and skip alike.
    ''' </summary>
    Private _isUpdated As Boolean = False

    Public ReadOnly Property IsUpdated() As Boolean
        Get
            Return _isUpdated
        End Get
    End Property

    ''' <summary>
    ''' ReportProgress throws InvalidOperationException unless WorkerReportsProgress is True, and
    ''' every stage reports its text through it.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        WorkerReportsProgress = True
        WorkerSupportsCancellation = True

        ' Chooses where the temp and backup files live: next to the .mdb file for Access,
        ' otherwise the configured root folder.
        If DB.GetConnectionType(DB.g_Connection) = DB.DBConnectionType.MSAccess Then
            _rootFolder = IO.Path.GetDirectoryName(Common.Settings.Instance.AConnectedDBPath)
        Else
            _rootFolder = Common.Settings.Instance.AConnectedFMRoot
        End If
        _backupFolder = IO.Path.Combine(_rootFolder, "Резервные копии")
        _tempDbPath = IO.Path.Combine(_rootFolder, "_tempDB")
        ' pg_dump produces an archive, so the PostgreSQL temp name gets a .backup extension. The
        ' Access copy keeps the bare name _tempDB.
        If (DB.GetConnectionType(DB.g_Connection) = DB.DBConnectionType.PostgreSQL) Then
            _tempDbPath += ".backup"
        End If

        _versionReleases = New List(Of Common.VersionRelease)

        _fromVersion = GetConnectedDbVersion()
        _toVersion = GetAppDbVersion()

        _versionReleases = WorkspaceState.GetVersionReleases()
    End Sub

    ''' <summary>
    ''' MyBase.OnDoWork raises DoWork for any external handlers first. Every exception from the
    ''' update is caught here and turned into progress messages, so a failure reaches listeners as
    ''' ProgressChanged text rather than through RunWorkerCompleted.
    ''' </summary>
    Protected Overrides Sub OnDoWork(e As DoWorkEventArgs)
        MyBase.OnDoWork(e)

        Try
            _isUpdated = True

            _progress = 0
            ReportUpdateStarted()
            RunUpdate()
            ReportUpdateFinished()
        Catch ex As Exception
            ReportUpdateError(ex.Message, ex)
        Finally
            ' Removes the temp copy or dump in every outcome. For Access, a failed run therefore
            ' leaves only the original file, which the update never touched.
            If (IO.File.Exists(_tempDbPath)) Then
                IO.File.Delete(_tempDbPath)
            End If
            _isUpdated = False
        End Try
    End Sub

    ''' <summary>
    ''' Runs the stages in order and checks IsCancelled between them. That check can block while the
    ''' confirmation dialog is open, so a stage never starts before the user has answered.
    ''' </summary>
    Private Sub RunUpdate()
        _isCancelled = False

        ' A False result skips the whole update without an error and without a stage event. A
        ' missing utility or a failed version query throws instead, and OnDoWork reports it.
        If CheckPgUtils() Then
            ' Closes the shared connection before copying. UpdateDatabase opens its own connection
            ' and leaves DB.g_Connection as Nothing when it returns.
            DB.CloseDatabaseConnection()

            ' Nothing runs when the database is already at or above the application version. When
            ' this test passes, GetReleasesForUpdate either returns at least one release or
            ' throws, so the step division in UpdateDatabase never divides by zero.
            If _fromVersion.Version < _toVersion.Version Then
                OnChangeStatus(0)

                CopyToTempDatabase(10)

                If Not IsCancelled() Then
                    OnChangeStatus(1)

                    UpdateDatabase(70, _fromVersion, _toVersion)
                    If Not IsCancelled() Then
                        OnChangeStatus(2)

                        ' Selects the file to back up. For PostgreSQL it is the dump taken before
                        ' the update. For Access it is the original .mdb, which still holds the
                        ' old data because the update ran on the temp copy.
                        Dim sql_script As String = String.Empty
                        If (Common.Settings.Instance.DBConnectionType = "PG") Then
                            sql_script = _tempDbPath
                        Else
                            sql_script = Common.Settings.Instance.AConnectedDBPath
                        End If
                        BackupOldDatabase(10, _backupFolder, sql_script)

                        If Not IsCancelled() Then
                            ' Only the Access path swaps files. PostgreSQL was updated in place
                            ' through the live server connection, so there is nothing to move.
                            If (Common.Settings.Instance.DBConnectionType = "MA") Then
                                ReplaceDatabaseWithUpdated(10)
                            End If
                            OnChangeStatus(3)
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Budget is the share of progress this step adds. PostgreSQL dumps through
    ''' PgUtilsWorker.MakeBackup. Access copies the file and overwrites any leftover temp file.
    ''' Either failure is wrapped with the temp path and ends the run before the database is
    ''' touched.
    ''' </summary>
    Private Sub CopyToTempDatabase(ByVal numStepsForCopy As Integer)
        ReportProgress(_progress, "Копирование базы данных во временную базу")

        Try
            If (Common.Settings.Instance.DBConnectionType = "PG") Then

                PgUtilsWorker.MakeBackup(_tempDbPath)
            Else
                IO.File.Copy(Common.Settings.Instance.AConnectedDBPath, _tempDbPath, True)
            End If
            _progress += numStepsForCopy

        Catch ex As Exception
            Throw New Exception($"Ошибка при копировании базы во временную базу '{_tempDbPath}'", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Only for PostgreSQL connections; any other connection type returns True at once. The server
    ''' version is checked first against pg_dump and then against pg_restore, both taken from the
    ''' configured utilities folder.
    ''' </summary>
    Private Function CheckPgUtils() As Boolean
        If DB.GetConnectionType(DB.g_Connection) = DB.DBConnectionType.PostgreSQL Then
            Try
                PgUtilsWorker.CheckPostgresServerAndUtilVersions(DB.g_Connection, IO.Path.Combine(Common.Settings.Instance.PgUtilsDir, "pg_dump.exe"))
            Catch exFileNotFound As IO.FileNotFoundException
                Throw New IO.FileNotFoundException("Файл утилиты резервного копирования pg_dump не был найден в папке pg_utils", exFileNotFound)
            Catch exBoWhilePgServerVersionCalculate As BOException
                Throw New BOException("Произошла ошибка при получении версии сервера базы данных PostgreSQL", exBoWhilePgServerVersionCalculate)
            Catch exServerVersionMismatch As ServerVersionMismatchException
                _log.InfoFormat("Версия сервера базы данных PostgreSQL выше чем версия утилиты резервного копирования")
                _log.InfoFormat("Версия сервера: {0}", PgUtilsWorker.GetDbServerVersion(DB.g_Connection))
                _log.InfoFormat("Версия утилиты: {0}", PgUtilsWorker.GetBackupUtilVersion())
                Common.Alert.Warning(Nothing, "Версия сервера базы данных PostgreSQL выше чем версия утилиты резервного копирования pg_dump, скачайте утилиту с официального сайта PostgreSQL и скопируйте в папку pg_utils по пути, где установлен Помощник Арбитражного Управляющего")
                _isCancelled = True
                Return False
            End Try

            Try
                ' Same check for pg_restore. A mismatch here also logs both versions, warns the
                ' user and returns False.
                PgUtilsWorker.CheckPostgresServerAndUtilVersions(DB.g_Connection, IO.Path.Combine(Common.Settings.Instance.PgUtilsDir, "pg_restore.exe"))
            Catch exFileNotFound As IO.FileNotFoundException
                Throw New IO.FileNotFoundException("Файл утилиты восстановления из резервной копии pg_restore не был найден в папке pg_utils", exFileNotFound)
            Catch exBoWhilePgServerVersionCalculate As BOException
                Throw New BOException("Произошла ошибка при получении версии сервера базы данных PostgreSQL", exBoWhilePgServerVersionCalculate)
            Catch exServerVersionMismatch As ServerVersionMismatchException
                _log.InfoFormat("Версия сервера базы данных PostgreSQL выше чем версия утилиты резервного копирования")
                _log.InfoFormat("Версия сервера: {0}", PgUtilsWorker.GetDbServerVersion(DB.g_Connection))
                _log.InfoFormat("Версия утилиты: {0}", PgUtilsWorker.GetRestoreUtilVersion())
                Common.Alert.Warning(Nothing, "Версия сервера базы данных PostgreSQL выше чем версия утилиты восстановления из резервной копии pg_restore, скачайте утилиту с официального сайта PostgreSQL и скопируйте в папку pg_utils по пути, где установлен Помощник Арбитражного Управляющего")
                Return False
            End Try
        End If

        Return True
    End Function

    ''' <summary>
    ''' Budget is the total progress share for all releases. Opens the connection the releases run
    ''' on: the temp .mdb copy for Access, or the live server from the settings for PostgreSQL. The
    ''' release chain is then split at major 3 minor 120, because the two halves use different
    ''' helper sets and different transaction handling.
    ''' </summary>
    Private Sub UpdateDatabase(ByVal numStepsForUpdate As Integer, ByVal fromVersion As Common.AMAVersion, ByVal toVersion As Common.AMAVersion)
        Try
            If Common.Settings.Instance.DBConnectionType = "MA" Then
                DB.OpenMSAccessDataBaseConnection(_tempDbPath, True, True)
            Else
                DB.OpenDatabaseConnectionBySettingsConfig()
            End If
        Catch ex As Exception
            ' A connection failure is wrapped and aborts the run before any script executes.
            Throw New Exception("Не удалось подключиться к базе данных", ex)
        End Try
        Dim updateDb = DB.g_Connection
        ' PostgreSQL updates are refused unless the starting version passes _IsPostgresVersionOk,
        ' so an older PostgreSQL database stops here with no changes made.
        If (DB.GetConnectionType(updateDb) = DB.DBConnectionType.PostgreSQL) AndAlso (Not _IsPostgresVersionOk(fromVersion.Version)) Then
            Throw New Exception("Обновление базы данных PostgreSQL доступно c версии 3.12.0.0")
        End If
        ReportProgress(_progress, "Запуск обновления")
        Dim stepsForVersion = GetReleasesForUpdate(fromVersion, toVersion)
        Dim stepsListBeforeResetSQLCounter = New List(Of Common.VersionRelease)
        Dim stepsListAfterResetSQLCounter = New List(Of Common.VersionRelease)
        ' Uses the same threshold as the check above: a release at 3.130 goes to the second list
        ' and one at 3.110 to the first. If every release is newer than fromVersion, a PostgreSQL
        ' run leaves the first list empty and runs entirely in one transaction.
        For Each verStep In stepsForVersion
            If _IsPostgresVersionOk(verStep.DBVersion.Version) Then
                stepsListAfterResetSQLCounter.Add(verStep)
            Else
                stepsListBeforeResetSQLCounter.Add(verStep)
            End If
        Next
        ' VB's / operator divides as Double, and CInt rounds halves to even. With a budget of 70,
        ' three releases get 23 each (69 in total) and four get 18 each (72 in total), so the
        ' update share only approximates 70.
        Dim numSteps = CInt(numStepsForUpdate / stepsForVersion.Count)
        Try
            ' numSteps is passed ByRef and stays the same for every release, so both loops advance
            ' progress by the same amount. The releases are ordered, so every
            ' release in the first list comes before every release in the second.
            UpdateReleasesBeforeCounterReset(numSteps, stepsListBeforeResetSQLCounter, updateDb)
            UpdateReleasesAfterCounterReset(numSteps, stepsListAfterResetSQLCounter, updateDb)
        Finally
            ' Closes the update connection and clears the global one even after a failure. The
            ' stages that follow in RunUpdate work only on files.
            DB.CloseDatabaseConnection(updateDb)
            DB.g_Connection = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Looks only at Major and Minor. 3.120 and 3.130.2 pass; 3.110 and 2.99 fail; any 4.x passes.
    ''' </summary>
    Private Function _IsPostgresVersionOk(postgreVersion As Version) As Boolean
        Return (postgreVersion.Major > 3 OrElse (postgreVersion.Major = 3 AndAlso postgreVersion.Minor >= 120))
    End Function

    ''' <summary>
    ''' Runs releases below 3.120 with no transaction, so each statement commits on its own. A
    ''' failure midway leaves earlier releases applied; for Access, only in the temp copy. numSteps
    ''' is passed ByRef but only read here.
    ''' </summary>
    Private Sub UpdateReleasesBeforeCounterReset(ByRef numSteps As Integer, ByVal releasesForUpdate As List(Of Common.VersionRelease), ByVal connection As IDbConnection)
        Try
            ' Resets the shared flag before the loop, so each run can add the shortname column
            ' once, either at 2.73.1 or at 3.95.0.
            _needAddShortname = True
            For Each rel In releasesForUpdate
                ' The version text is sent before the cancel check, so a cancelled run still shows
                ' the release it stopped at.
                ReportProgress(_progress, $"Обновление базы данных до версии {rel.DBVersion.ToString}")

                If IsCancelled() Then
                    Exit Sub
                End If

                ' The 2.74.2 data step runs before that release's script, unlike the other version
                ' helpers, which run after the script.
                UpdateTo2742(rel.DBVersion.Version, connection)

                'Выполняем изменения в структуре таблиц
                ExecuteUpdateScript(connection, rel.NameScript)

                ' These branches match on Major and Minor, plus Build where tested. At most one
                ' branch runs per release, and a 2.16 release with any build takes the first
                ' branch.
                If rel.DBVersion.Version.Major = 2 AndAlso rel.DBVersion.Version.Minor = 16 Then
                    _log.Debug("Update assembly dates and times")
                    OBVEVO.DBUpdate.DBUpdate.AssemblyUpdate(connection)

                ElseIf rel.DBVersion.Version.Major = 2 AndAlso rel.DBVersion.Version.Minor = 45 Then
                    _log.Debug("Update item list photos")
                    OBVEVO.DBUpdate.DBUpdate.ItemListPhotoUpdate(connection)
                    _log.Debug("Update deptor info in managers")
                    OBVEVO.DBUpdate.DBUpdate.DeptorInfoUpdate(connection)
                ElseIf rel.DBVersion.Version.Major = 2 AndAlso rel.DBVersion.Version.Minor = 46 Then
                    _log.Debug("Update agenta text")
                    OBVEVO.DBUpdate.DBUpdate.AgendaTextUpdate(connection)

                ElseIf rel.DBVersion.Version.Major = 2 AndAlso rel.DBVersion.Version.Minor = 50 Then
                    _log.Debug("Move file storage")
                    OBVEVO.DBUpdate.DBUpdate.MoveFileStorage(_rootFolder)

                ElseIf rel.DBVersion.Version.Major = 2 AndAlso rel.DBVersion.Version.Minor = 61 Then
                    OBVEVO.DBUpdate.DBUpdate.AccountTransactionUpdate()

                ElseIf rel.DBVersion.Version.Major = 3 AndAlso rel.DBVersion.Version.Minor = 96 AndAlso rel.DBVersion.Version.Build < 0 Then
                    UpdateAppointments(connection)
                    UpdateMail(rel.DBVersion.Version, connection)
                ElseIf rel.DBVersion.Version.Major = 3 AndAlso rel.DBVersion.Version.Minor = 97 AndAlso rel.DBVersion.Version.Build = 0 Then
                    ' Exactly 3.97.0. The FA update is built from the current manager id in the
                    ' workspace and is given no connection.
                    UpdateFa()

                ElseIf rel.DBVersion.Version.Major = 3 AndAlso rel.DBVersion.Version.Minor = 110 AndAlso rel.DBVersion.Version.Build < 0 Then
                    ' Both column adders catch and log their own errors, so a failure here does
                    ' not stop the release.
                    AddMailOutColumns(rel.DBVersion.Version, connection)
                    AddMailRegistryColumns(rel.DBVersion.Version, connection)

                End If

                ' Every helper below checks the release version itself and does nothing when it
                ' does not match. All of them are called for every release, and their order only
                ' matters where two share a version: at 3.94.1 the data step runs before the JSON
                ' step, and at 3.95.0 the JSON step runs before the shortname and data step.
                AddContactShortnameTo2731(rel.DBVersion.Version, connection)
                UpdateJsonTo2762(rel.DBVersion.Version, connection)
                UpdateTo3941(rel.DBVersion.Version, connection)
                UpdateTo2763(rel.DBVersion.Version, connection)
                UpdateTo3963(rel.DBVersion.Version, connection)
                UpdateTo3993(rel.DBVersion.Version, connection)
                UpdateJsonTo3941(rel.DBVersion.Version, connection)
                UpdateJsonTo395(rel.DBVersion.Version, connection)
                UpdateTo3950(rel.DBVersion.Version, connection)
                UpdateJsonTo3970(rel.DBVersion.Version, connection)
                UpdateActionDocumentsTo3970(rel.DBVersion.Version, connection)
                UpdateJsonTo3980(rel.DBVersion.Version, connection)
                UpdateManagerProcedureTo3980(rel.DBVersion.Version, connection)
                UpdateJsonTo3981(rel.DBVersion.Version, connection)
                UpdateDebtorInnTo3990(rel.DBVersion.Version, connection)
                UpdateContactsTo3991(rel.DBVersion.Version, connection)
                UpdateMailReportStringTo3991(rel.DBVersion.Version, connection)
                UpdateAppointmentsTo3993(rel.DBVersion.Version, connection)
                UpdateManagerPasswordsTo3100(rel.DBVersion.Version, connection)
                UpdateCourtDocumentsTo31002(rel.DBVersion.Version, connection)
                UpdateBuildingSum(rel.DBVersion.Version)
                UpdateContactsTo3110(rel.DBVersion.Version, connection)
                UpdateTo31102(rel.DBVersion.Version, connection)

                ' Progress advances only after the whole release, script and helpers, has run.
                _progress += numSteps
            Next
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Runs releases from 3.120 on. For PostgreSQL, all of them share one ReadCommitted transaction
    ''' together with the permission refresh, and it commits once at the end. Any failure or cancel
    ''' therefore rolls back every release in this list. For Access the transaction is Nothing, and
    ''' each statement commits by itself.
    ''' </summary>
    Private Sub UpdateReleasesAfterCounterReset(ByRef numSteps As Integer, ByVal releasesForUpdate As List(Of Common.VersionRelease), ByVal connection As IDbConnection)
        Dim transaction As IDbTransaction = Nothing
        If (DB.GetConnectionType(connection) = DB.DBConnectionType.PostgreSQL) Then
            transaction = connection.BeginTransaction(IsolationLevel.ReadCommitted)
        End If
        Try
            For Each rel In releasesForUpdate
                ReportProgress(_progress, $"Обновление базы данных до версии {rel.DBVersion.ToString}")

                If IsCancelled() Then
                    ' A cancel rolls back and returns without an exception. RunUpdate then sees
                    ' the same cancel flag and skips the backup stage.
                    If (transaction IsNot Nothing) Then transaction.Rollback()
                    Exit Sub
                End If

                'Выполняем изменения в структуре таблиц
                ExecuteUpdateScript(connection, rel.NameScript, transaction)

                ' The helpers below use the same exact-version tests and receive the shared
                ' transaction. Those that share a version run in the order listed. For example,
                ' the two-part 3.130 group runs debtor accounts, data-exchange options and
                ' documents, and UpdateAccountsTo3130 runs later.
                UpdateDebtorAccountsTo3130(rel.DBVersion.Version, connection, transaction)
                UpdateDebtorAccountsTo31302(rel.DBVersion.Version, connection, transaction)
                UpdateDataExchangeOptionsTo3130(rel.DBVersion.Version, connection, transaction)
                UpdateDocumentsTo3130(rel.DBVersion.Version, connection, transaction)
                UpdateTo31302(rel.DBVersion.Version, connection, transaction)
                UpdateJsonTo3140(rel.DBVersion.Version, connection, transaction)
                UpdateTo3140(rel.DBVersion.Version, connection, transaction)
                UpdateAppointmentsTo3140(rel.DBVersion.Version, connection, transaction)
                UpdateAccountsTo3130(rel.DBVersion.Version, connection, transaction)
                UpdateCourtsTo3140(rel.DBVersion.Version, connection, transaction)
                UpdateDebtorDebtAnalyseTo3150(rel.DBVersion.Version, connection, transaction)
                UpdateDebtorDebtAnalyseTo31501(rel.DBVersion.Version, connection, transaction)

                UpdateAccountsTo3180(rel.DBVersion.Version, connection, transaction)
                UpdateDebtorInfoTo3180(rel.DBVersion.Version, connection, transaction) '3180
                UpdateDataExchangeOptionsTo3190(rel.DBVersion.Version, connection, transaction) '3190
                UpdateJsonTo3190(rel.DBVersion.Version, connection, transaction) '31803To3190
                UpdateAccountTransactionsTo3200(rel.DBVersion.Version, connection, transaction) '3200
                UpdateItemListTo3200(rel.DBVersion.Version, connection, transaction)
                UpdateDebtorDebtTo3200(rel.DBVersion.Version, connection, transaction)
                UpdateMailRegistryTo3200(rel.DBVersion.Version, connection, transaction)
                UpdateItemGroupsTo3210(rel.DBVersion.Version, connection, transaction)
                UpdatePersonalItemsTo3210(rel.DBVersion.Version, connection, transaction)
                UpdateAccountsTo3210(rel.DBVersion.Version, connection, transaction) '3210 3200-3210
                UpdateAccountTransactionsTo3210(rel.DBVersion.Version, connection, transaction) '3200-3210
                UpdateDebtorAccountsTo32100(rel.DBVersion.Version, connection, transaction) '3210-32100
                UpdateTo3220(rel.DBVersion.Version, connection, transaction)
                UpdateMailTo3220(rel.DBVersion.Version, connection, transaction) '3210 - 3220
                RemoveUndefinedPersonalItemsTo3220(rel.DBVersion.Version, connection, transaction) '3220 - 3220
                UpdatePersonalPropertyMortgageeTo3220(rel.DBVersion.Version, connection, transaction)
                UpdateWorkersTo3220(rel.DBVersion.Version, connection, transaction)
                UpdateMeetingsTo3220(rel.DBVersion.Version, connection, transaction)
                UpdateDebtorDebtTo3220(rel.DBVersion.Version, connection, transaction)
                ' 3230 - 3230
                UpdateAppointmentsAssigneeTo3230(rel.DBVersion.Version, connection, transaction, rel.DateRelease, Common.Common.g_IsEnterprise)
                UpdateItemListTo3230(rel.DBVersion.Version, connection, transaction)
                UpdateDebtorsDebtTo3230(rel.DBVersion.Version, connection, transaction)
                UpdateDataExchangeTo3230(rel.DBVersion.Version, connection, transaction)
                UpdateCourtDocumentsTo3230(rel.DBVersion.Version, connection, transaction)
                PersonalPropertyUpdateMortgagee(rel.DBVersion.Version, connection, transaction)
                UpdateAppointmentsTo32301(rel.DBVersion.Version, connection, transaction, Common.Common.g_IsEnterprise)
                UpdateCreditorClaimsTo3240(rel.DBVersion.Version, connection, transaction)
                UpdateDebtorsDebtTo3250(rel.DBVersion.Version, connection, transaction)
                UpdateManagerDebtorsTo3250(rel.DBVersion.Version, connection, transaction)
                UpdateDataExchangeTo3250(rel.DBVersion.Version, connection, transaction)
                UpdateManagerProcedureTo3260(rel.DBVersion.Version, connection, transaction)
                UpdateDebtorDebtTo3260(rel.DBVersion.Version, connection, transaction)
                UpdateItemListTo3260(rel.DBVersion.Version, connection, transaction)
                UpdateMailTo3260(rel.DBVersion.Version, connection, transaction)
                UpdateContactRegionsTo3260(rel.DBVersion.Version, connection, transaction)
                CheckDebtorsDebtWarningTo32601(rel.DBVersion.Version, connection, transaction)
                UpdateDebtorSpouseTo3270(rel.DBVersion.Version, connection, transaction)
                UpdateReportSettingsTo3280(rel.DBVersion.Version, connection, transaction)
                UpdatePersonalPropertySaleTo3280(rel.DBVersion.Version, connection, transaction)
                UpdateCourtDocumentsTo3290(rel.DBVersion.Version, connection, transaction)
                UpdateManagerProcedureTo3290(rel.DBVersion.Version, connection, transaction)
                'itemList
                ItemList.ItemList32901To3300.UpdateItemListTo3300(rel.DBVersion.Version, connection, transaction)

                ' Helpers from here on live in other update classes but take the same version,
                ' connection and transaction arguments.
                DBSchemaUpdate.DropIndexAndTableTo3300.UpdateDropIndexAndTableTo3300(rel.DBVersion.Version, connection, transaction)

                ItemList.PersonalPropertyUpdateReason33001To4100.UpdateItemListPersonalItemTo4100(rel.DBVersion.Version, connection, transaction)

                DebtorUpdate.DebtorDependentsJsonTo4200.UpdateDetorDependentsTo4200(rel.DBVersion.Version, connection, transaction)
                ManagerProcedureUpdate.ManagerProcedureTo43000.UpdateManagerProcedureTo43000(rel.DBVersion.Version, connection, transaction)
                DebtorUpdate.DebtorNameNewLineTo4400.UpdateDebtorNameNewLineTo4400(rel.DBVersion.Version, connection, transaction)
                CourtDocumentsUpdate.CourtDocumentsUpdateTo4400.UpdateCourtDocumentsTo4400(rel.DBVersion.Version, connection, transaction)
                MettingUpdate.AssemblyTo5100.UpdateAssemblyTo5100(rel.DBVersion.Version, connection, transaction)
                MailUpdate.MailOutTo52002.UpdatePersonListJson(rel.DBVersion.Version, connection, transaction)


                _progress += numSteps
            Next
            ' After all releases, the object permissions are refreshed only when the configured
            ' PostgreSQL user is a superuser. This runs inside the same transaction, so a failure
            ' here also rolls back the releases.
            If (DB.GetConnectionType(connection) = DB.DBConnectionType.PostgreSQL) Then
                Dim dbUserName = Common.Settings.Instance.PGDBUser
                If (BO.PGPermissionsBO.IsSuperuser(connection, dbUserName, transaction)) Then
                    ReportProgress(_progress, "Обновление прав на работу с объектами базы данных")
                    UpdatePermissions(connection, transaction)
                End If
            End If

            ' Nothing is committed until every release and the permission step have succeeded.
            If (transaction IsNot Nothing) Then transaction.Commit()
        Catch
            ' The bare Catch rolls back and then rethrows the original exception unchanged for
            ' OnDoWork to report.
            If (transaction IsNot Nothing) Then transaction.Rollback()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Выполнение скриптов из папки ресурсов
    ''' </summary>
    ''' <param name="connection">Текущее подключение</param>
    ''' <param name="updateFileName">Название файла для обновления</param>
    Private Sub ExecuteUpdateScript(ByVal connection As IDbConnection, ByVal updateFileName As String, Optional ByVal transaction As IDbTransaction = Nothing)

        ' Reads the first four characters of the script name as a number. A name starting "3.13"
        ' gives 3.13; one starting "2.65" gives 2.65. Only values above 2.69 get the
        ' ActionDocument and account-category pre-checks. A prefix that does not parse throws
        ' FormatException here, outside the line-numbered handler below.
        Dim mainVersion = Double.Parse(updateFileName.Substring(0, 4), CultureInfo.InvariantCulture)

        ' PostgreSQL reads a parallel script that has "-pg" inserted before the first ".sql", so
        ' "x.sql" becomes "x-pg.sql". A name without ".sql" makes IndexOf return -1, and Insert
        ' then throws.
        If (DB.GConnectionType = DB.DBConnectionType.PostgreSQL) Then
            updateFileName = updateFileName.Insert(updateFileName.IndexOf(".sql"), "-pg")
        End If

        Dim idsl As String

        Dim row_number As Integer = 1

        Dim has_sql As Boolean = False

        Dim sql As String = ""

        ' The script is an embedded resource read as Windows-1251 text. Using disposes the
        ' resource stream when the method exits.
        Using ms As New IO.StreamReader(GetUpdateScriptStream(updateFileName), Encoding.GetEncoding(1251))

        Dim iacuc As New AccountCategoryUpdate.AccountCategoryIdUpdate
        Try
            ' Splits the script into statements line by line. Each line is trimmed, lines starting
            ' with "--" are dropped, and the rest are joined with single spaces. A statement runs
            ' when a line ends with ";". Blank lines before a statement are skipped; inside a
            ' statement they add one space.
            Do Until ms.EndOfStream
                idsl = ms.ReadLine()

                idsl = idsl.Trim

                If ((has_sql) OrElse (idsl <> "")) Then

                    If (Not idsl.StartsWith("--")) Then
                        If (Not has_sql) Then
                            has_sql = True

                        End If

                        If sql.Length > 0 Then
                            sql &= " "
                        End If
                        sql &= idsl

                        ' For example, the lines "UPDATE T" and "SET a = 1;" run as "UPDATE T SET
                        ' a = 1;". A semicolon in the middle of a line does not split it, so two
                        ' statements on one line go out as one command.
                        If idsl.EndsWith(";") Then
                            If mainVersion > 2.69 Then
                                ' The pre-checks run before the statement itself and inside the
                                ' same transaction when one was given, so their deletions roll
                                ' back along with it.
                                UpdateActionDocument(sql, connection, transaction)
                                ' Only the current line, not the joined statement, is passed to
                                ' the account-category check, so it matches only an INSERT written
                                ' on a single line or ending on this line.
                                If iacuc.IsInsertAccountCategoryCommand(idsl) Then
                                    iacuc.UpdateCategoryIdIfExist(idsl, connection, transaction)
                                End If
                            End If

                            ExecuteSql(connection, sql, transaction)
                            sql = ""
                            has_sql = False

                        End If

                    End If

                End If

                row_number += 1
            Loop

            ' A final statement with no closing ";" still runs after the last line has been read.
            If (has_sql) Then
                ExecuteSql(connection, sql, transaction)
            End If

        Catch ex As Exception
            ' row_number counts every physical line from 1, blanks and comments included, so the
            ' message names the line being read when the failure happened; for a multi-line
            ' statement that is its last line. A failure in the trailing statement reports the
            ' line count plus one.
            Throw New Exception(String.Format("Ошибка в обновлении {0} в строке {1}", updateFileName, row_number), ex)
        End Try
        End Using

    End Sub


    ''' <summary>
    ''' Before a scripted ActionDocument UPDATE or INSERT runs, this method removes rows that would
    ''' clash with it. Only statements in the two exact shapes built below are recognised; any other
    ''' SQL passes through untouched.
    ''' </summary>
    Private Sub UpdateActionDocument(ByVal sql As String, ByVal connection As IDbConnection, Optional ByVal transaction As IDbTransaction = Nothing)
        Try
            Dim pattern As String = String.Empty
            ' GUID literals are written in single quotes in the PostgreSQL scripts and in braces
            ' in the Access scripts. The pattern needs the 8-4-4-4-12 hex layout.
            If (DB.GetConnectionType(connection) = DB.DBConnectionType.PostgreSQL) Then
                pattern = "\'[0-9a-fA-F]{8}-([0-9a-fA-F]{4}-){3}[0-9a-fA-F]{12}\'"
            Else
                pattern = "\{[0-9a-fA-F]{8}-([0-9a-fA-F]{4}-){3}[0-9a-fA-F]{12}\}"
            End If
            Dim regGuid As New Regex(pattern)
            ' Each \s matches exactly one whitespace character, with optional single spaces around
            ' "=" and after commas. Statements therefore match only with single spacing, which the
            ' line joining in ExecuteUpdateScript produces between lines.
            Dim regUpdateActionDocument As New Regex("UPDATE\sActionDocument\sSET\sdocument_id\s?=\s?" & pattern & "\sWHERE\sdocument_id\s?=\s?" & pattern & "\;")
            Dim regInsertActionDocument As New Regex("INSERT\sINTO\sActionDocument\s?\(procedure_id\,\s?action_id\,\s?document_id\)\sVALUES\s\(" & pattern & "\,\s?" & pattern & "\,\s?" & pattern & "\)\;")


            If regUpdateActionDocument.IsMatch(sql) Then
                Dim matches As MatchCollection = regGuid.Matches(sql)
                ' The first GUID in the UPDATE is the new document_id in SET. Rows already
                ' carrying that id and flagged custom are deleted before the scripted UPDATE moves
                ' other rows onto it.
                Dim actionDocDs = BO.ActionDocumentBO.GetByDocumentId(New Guid(getGuid(matches(0).ToString())), transaction)
                If actionDocDs.ActionDocument.Count > 0 Then
                    For Each actionDoc In actionDocDs.ActionDocument
                        If actionDoc.custom Then
                            ActionDocumentsUpdate.ActionDocumentOperations.Delete(connection, transaction, actionDoc.document_id, actionDoc.procedure_id, actionDoc.action_id)
                        End If
                    Next
                End If
            ElseIf regInsertActionDocument.IsMatch(sql) Then
                ' In the INSERT, the GUIDs appear in column order: procedure, action, document. An
                ' existing row with all three ids is deleted so the scripted INSERT does not add
                ' it a second time.
                Dim matches As MatchCollection = regGuid.Matches(sql)
                Dim procedureId As New Guid(getGuid(matches(0).ToString()))
                Dim actionId As New Guid(getGuid(matches(1).ToString()))
                Dim documentId As New Guid(getGuid(matches(2).ToString()))
                Dim actionDocument = ActionDocumentsUpdate.ActionDocumentOperations.GetByDocumentAndActionAndProcedure(connection, transaction, procedureId, actionId, documentId)
                If actionDocument.ActionDocument.Count > 0 Then
                    ActionDocumentsUpdate.ActionDocumentOperations.Delete(connection, transaction, documentId, procedureId, actionId)
                End If
            End If
        Catch ex As Exception
            ' Any failure here is wrapped and propagates through ExecuteUpdateScript, which adds
            ' the script name and line number.
            Throw New Exception("Ошибка при обновлении мероприятий", ex)
        End Try


    End Sub

    ''' <summary>
    ''' Strips surrounding braces and single quotes from either literal style, leaving the bare
    ''' hexadecimal form that New Guid parses.
    ''' </summary>
    Private Function getGuid(value As String) As String
        Return value.Trim("{"c, "}"c, "'"c)
    End Function

    ''' <summary>
    ''' Acts only at 2.73.1. A failed ALTER is only logged. The flag is still cleared and the JSON
    ''' update still runs, all without a transaction.
    ''' </summary>
    Private Sub AddContactShortnameTo2731(ByVal dbVersion As Version, connection As IDbConnection)
        If (dbVersion.Major = 2 AndAlso dbVersion.Minor = 73 AndAlso dbVersion.Build = 1) Then
            Try
                ' Uses Text(255) for Access and varchar(255) for other connection types.
                Dim s As String = CStr(IIf(DB.GConnectionType = DB.DBConnectionType.MSAccess, "Text", "varchar"))

                Dim command As IDbCommand = connection.CreateCommand()
                command.CommandText = $"ALTER TABLE Contact ADD COLUMN shortname {s}(255)"
                command.ExecuteNonQuery()
            Catch ex As Exception
                _log.InfoFormat("Попытка добавить колонку shortname не удалась: {0}", ex)
            End Try
            _needAddShortname = False
            Dim jsonUpdater As New JsonUpdate.JsonUpdate272To273()
            jsonUpdater.Update(connection)
        End If
    End Sub

    ''' <summary>
    ''' The version argument is not used; the instance flag alone decides whether to run. Type names
    ''' differ by engine: Access gets Text, Integer and Currency, while others get varchar, int and
    ''' numeric(19,4).
    ''' </summary>
    Private Sub AddMailOutColumns(ByVal dbVersion As Version, connection As IDbConnection)
        If _needAddMailOutColumns Then
            Try
                Dim textType = String.Empty
                Dim intType = String.Empty
                Dim currencyType = String.Empty
                If DB.GConnectionType = DB.DBConnectionType.MSAccess Then
                    textType = "Text"
                    intType = "Integer"
                    currencyType = "Currency"
                Else

                    textType = "varchar"
                    intType = "int"
                    currencyType = "numeric (19,4)"
                End If
                Dim isql1 = connection.CreateCommand()
                isql1.CommandText = String.Format("ALTER TABLE MailOut ADD COLUMN russian_post_id {0}(20);", textType)
                Dim isql2 = connection.CreateCommand()
                isql2.CommandText = String.Format("ALTER TABLE MailOut ADD COLUMN russian_post_shipment_amount {0};", currencyType)
                Dim isql3 = connection.CreateCommand()
                isql3.CommandText = String.Format("ALTER TABLE MailOut ADD COLUMN weight {0};", intType)
                Dim isql4 = connection.CreateCommand()
                isql4.CommandText = String.Format("ALTER TABLE MailOut ADD COLUMN declared_amount {0};", currencyType)
                Dim isql5 = connection.CreateCommand()
                isql5.CommandText = String.Format("ALTER TABLE MailOut ADD COLUMN type_envelope {0}(5);", textType)
                ' All commands are built first and then run in order. If one fails, the columns
                ' added before it stay, the flag stays True and the error is only logged.
                isql1.ExecuteNonQuery()
                isql2.ExecuteNonQuery()
                isql3.ExecuteNonQuery()
                isql4.ExecuteNonQuery()
                isql5.ExecuteNonQuery()
                _needAddMailOutColumns = False
            Catch exception As Exception
                _log.InfoFormat("Попытка добавить колонки для почты россии в исходящие не удалась: {0}", exception)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Same pattern as AddMailOutColumns, but for four MailRegistry columns. The flag is cleared
    ''' only when all four ALTERs succeed.
    ''' </summary>
    Private Sub AddMailRegistryColumns(ByVal dbVersion As Version, connection As IDbConnection)
        If _needAddMailRegistryColumns Then
            Try
                Dim textType = String.Empty
                Dim currencyType = String.Empty
                If DB.GConnectionType = DB.DBConnectionType.MSAccess Then
                    textType = "Text"
                    currencyType = "Currency"
                Else

                    textType = "varchar"
                    currencyType = "numeric (19,4)"
                End If
                Dim insert1 = connection.CreateCommand()
                insert1.CommandText = $"ALTER TABLE MailRegistry ADD COLUMN russian_post_id {textType}(20);"
                Dim insert2 = connection.CreateCommand()
                insert2.CommandText = $"ALTER TABLE MailRegistry ADD COLUMN russian_post_batch_amount {currencyType};"
                Dim insert3 = connection.CreateCommand()
                insert3.CommandText = $"ALTER TABLE MailRegistry ADD COLUMN russian_post_batch_name {textType}(100);"
                Dim insert4 = connection.CreateCommand()
                insert4.CommandText = $"ALTER TABLE MailRegistry ADD COLUMN type_notification {textType}(20);"
                insert1.ExecuteNonQuery()
                insert2.ExecuteNonQuery()
                insert3.ExecuteNonQuery()
                insert4.ExecuteNonQuery()
                _needAddMailRegistryColumns = False
            Catch exception As Exception
                _log.InfoFormat("Попытка добавить колонки для почты россии в реестр не удалась: {0}", exception)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Matches only 2.74.2. Because Version.Build is -1 for a two-part version, a 2.74 release does
    ''' not match.
    ''' </summary>
    Private Sub UpdateTo2742(ByVal dbVersion As Version, connection As IDbConnection)
        If dbVersion.Major = 2 AndAlso dbVersion.Minor = 74 AndAlso dbVersion.Build = 2 Then
            Dim updater As New Update2741To2742()
            updater.Update(connection)
        End If
    End Sub

    ''' <summary>
    ''' Acts only at 2.76.2, without a transaction, like every helper in the pre-3.120 loop.
    ''' </summary>
    Private Sub UpdateJsonTo2762(ByVal dbVersion As Version, connection As IDbConnection)
        If dbVersion.Major = 2 AndAlso dbVersion.Minor = 76 AndAlso dbVersion.Build = 2 Then
            Dim updater As New JsonUpdate.JsonUpdate2761To2762()
            updater.Update(connection)
        End If
    End Sub

    ''' <summary>
    ''' Exactly 3.97.0, which is also the release that runs the FA update and the ActionDocument
    ''' step.
    ''' </summary>
    Private Sub UpdateJsonTo3970(dbVersion As Version, connection As IDbConnection)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 97 AndAlso dbVersion.Build = 0 Then
            Dim updater As New JsonUpdate.JsonUpdate3963To3970
            updater.Update(connection)
        End If
    End Sub

    ''' <summary>
    ''' 3.98.0 only. At this version UpdateManagerProcedureTo3980 runs right after this JSON step.
    ''' </summary>
    Private Sub UpdateJsonTo3980(ByVal dbVersion As Version, connection As IDbConnection)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 98 AndAlso dbVersion.Build = 0 Then
            Dim updater As New JsonUpdate.JsonUpdate3972To3980
            updater.Update(connection)
        End If
    End Sub

    Private Sub UpdateJsonTo3981(dbVersion As Version, connection As IDbConnection)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 98 AndAlso dbVersion.Build = 1 Then
            Dim updater As New JsonUpdate.JsonUpdate3980To3981
            updater.Update(connection)
        End If
    End Sub

    Private Sub UpdateTo3941(ByVal dbVersion As Version, connection As IDbConnection)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 94 AndAlso dbVersion.Build = 1 Then
            Dim updater As New Update394To3941()
            updater.Update(connection)
        End If
    End Sub

    ''' <summary>
    ''' Build &lt; 0 means the release is the two-part 3.130 itself. The 3.130.2 release has
    ''' separate helpers.
    ''' </summary>
    Private Sub UpdateAccountsTo3130(dbVersion As Version, connection As IDbConnection, transaction As IDbTransaction)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 130 AndAlso dbVersion.Build < 0 Then
            Dim upd31201 As New AccountUpdate.Update31201To3130()
            upd31201.Update(connection, transaction)
        End If
    End Sub

    Private Sub UpdateTo2763(dbVersion As Version, connection As IDbConnection)
        If dbVersion.Major = 2 AndAlso dbVersion.Minor = 76 AndAlso dbVersion.Build = 3 Then
            Dim updater As New Update2762To2763()
            updater.Update(connection)
        End If
    End Sub

    Private Sub UpdateTo3963(dbVersion As Version, connection As IDbConnection)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 96 AndAlso dbVersion.Build = 3 Then
            Dim updater As New Update3962To3963()
            updater.Update(connection)
        End If
    End Sub

    Private Sub UpdateActionDocumentsTo3970(dbVersion As Version, connection As IDbConnection)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 97 AndAlso dbVersion.Build = 0 Then
            Dim updater As New UpdateActionDocument3963To3970()
            updater.Update(connection)
        End If
    End Sub

    Private Sub UpdateTo3993(ByVal dbVersion As Version, connection As IDbConnection)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 99 AndAlso dbVersion.Build = 3 Then
            Dim upd3992to3993 As New Update3992To3993()
            upd3992to3993.Update(connection)
        End If
    End Sub

    ''' <summary>
    ''' Same two-part 3.130 test as UpdateAccountsTo3130, but called first in the loop, so debtor
    ''' accounts are converted before the account update.
    ''' </summary>
    Private Sub UpdateDebtorAccountsTo3130(dbVersion As Version, connection As IDbConnection, transaction As IDbTransaction)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 130 AndAlso dbVersion.Build < 0 Then
            Dim upd As New DeptorAccountUpdate.DeptorAccountUpdate()
            upd.Update(connection, transaction)
        End If
    End Sub

    ''' <summary>
    ''' 3.130.2 only. It runs before UpdateTo31302 for the same release.
    ''' </summary>
    Private Sub UpdateDebtorAccountsTo31302(dbVersion As Version, connection As IDbConnection, transaction As IDbTransaction)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 130 AndAlso dbVersion.Build = 2 Then
            Dim upd As New DeptorAccountUpdate.DeptorAccountUpdate31301To31302()
            upd.Update(connection, transaction)
        End If
    End Sub

    Private Sub UpdateDataExchangeOptionsTo3130(dbVersion As Version, connection As IDbConnection, transaction As IDbTransaction)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 130 AndAlso dbVersion.Build < 0 Then
            Dim upd31202 As New UserDataExchangeOptionsUpdate.UserDataExchangeOptionsUpdate()
            upd31202.Update(connection, transaction)
        End If
    End Sub

    Private Sub UpdateDocumentsTo3130(dbVersion As Version, connection As IDbConnection, transaction As IDbTransaction)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 130 AndAlso dbVersion.Build < 0 Then
            Dim upd311201 As New UpdateDocument31201To3130()
            upd311201.Update(connection, transaction)
        End If
    End Sub

    ''' <summary>
    ''' Two-part 3.210 only. In the loop it runs before UpdatePersonalItemsTo3210 and the 3.210
    ''' account helpers.
    ''' </summary>
    Private Sub UpdateItemGroupsTo3210(dbVersion As Version, connection As IDbConnection, transaction As IDbTransaction)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 210 AndAlso dbVersion.Build < 0 Then
            Dim update32101 As New ItemGroupUpdate.UpdateItemGroup3200To3210()
            update32101.Update(connection, transaction)
        End If
    End Sub

    ''' <summary>
    ''' 3.99.3 only, after UpdateTo3993 has handled the same release earlier in the loop.
    ''' </summary>
    Private Sub UpdateAppointmentsTo3993(ByVal dbVersion As Version, connection As IDbConnection)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 99 AndAlso dbVersion.Build = 3 Then
            Dim upd As New AppointmentUpdate.UpdateAppointments3992to3993()
            upd.Update(connection)
        End If
    End Sub

    Private Sub UpdateJsonTo3941(dbVersion As Version, connection As IDbConnection)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 94 AndAlso dbVersion.Build = 1 Then
            Dim updater As New JsonUpdate.JsonUpdate394To3941()
            updater.Update(connection)
        End If
    End Sub

    Private Sub UpdateJsonTo395(ByVal dbVersion As Version, connection As IDbConnection)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 95 AndAlso dbVersion.Build = 0 Then
            Dim updater As New JsonUpdate.JsonUpdate3941To395()
            updater.Update(connection)
        End If
    End Sub

    Private Sub UpdateManagerProcedureTo3980(ByVal dbVersion As Version, connection As IDbConnection)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 98 AndAlso dbVersion.Build = 0 Then
            Dim update As New ManagerProcedureUpdate.ManagerProcedureUpdate()
            update.Update(connection)
        End If
    End Sub

    ''' <summary>
    ''' Acts only at 3.99.0. A failure to make the INN column optional is logged and swallowed, so
    ''' the update continues with the column unchanged.
    ''' </summary>
    Private Sub UpdateDebtorInnTo3990(dbVersion As Version, connection As IDbConnection)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 99 AndAlso dbVersion.Build = 0 Then
            Dim debtorUpdate As New DebtorUpdate.DebtorUpdate()
            Try
                debtorUpdate.MakeDebtorINNOptionalColumn(dbVersion, connection)
            Catch ex As Exception
                _log.InfoFormat("Попытка сделать поле ИНН у должника не удалось: {0}", ex)
            End Try
        End If
    End Sub

    Private Sub UpdateDebtorInfoTo3180(dbVersion As Version, connection As IDbConnection, transaction As IDbTransaction)
        ' Build = -1 is the same test as Build < 0 used elsewhere: only the two-part 3.180
        ' matches.
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 180 AndAlso dbVersion.Build = -1 Then
            Dim upd As New DebtorUpdate.DebtorInfoUpdate()
            upd.Update(connection, transaction)
        End If
    End Sub


    ''' <summary>
    ''' 3.99.1 only. At that release UpdateMailReportStringTo3991 runs right after it.
    ''' </summary>
    Private Sub UpdateContactsTo3991(dbVersion As Version, connection As IDbConnection)
        If dbVersion.Major = 3 AndAlso
           dbVersion.Minor = 99 AndAlso
            dbVersion.Build = 1 Then
            Dim upd3991 As New ContactUpdate.ContactUpdate()
            upd3991.Update(connection)
        End If
    End Sub

    ''' <summary>
    ''' Passes the release version as text, as UpdateMail does for 3.96.
    ''' </summary>
    Private Sub UpdateMailReportStringTo3991(dbVersion As Version, connection As IDbConnection)
        If dbVersion.Major = 3 AndAlso
           dbVersion.Minor = 99 AndAlso
           dbVersion.Build = 1 Then
            Dim updater As New MailUpdate.MailUpdateReportString
            updater.Update(connection, dbVersion.ToString)
        End If
    End Sub

    ''' <summary>
    ''' At 3.95.0, adds Contact.shortname only if the 2.73.1 step did not already run in this
    ''' update, then always runs the 3.95.0 data step. A failed ALTER is logged and does not stop
    ''' that data step.
    ''' </summary>
    Private Sub UpdateTo3950(ByVal dbVersion As Version, connection As IDbConnection)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 95 AndAlso dbVersion.Build = 0 Then
            If _needAddShortname Then
                Try
                    Dim s As String = CStr(IIf(DB.GConnectionType = DB.DBConnectionType.MSAccess, "Text", "varchar"))

                    Dim command As IDbCommand = connection.CreateCommand()
                    command.CommandText = $"ALTER TABLE [Contact] ADD COLUMN shortname {s}(255)"

                    command.ExecuteNonQuery()
                Catch ex As Exception

                    _log.InfoFormat("Попытка добавить колонку shortname не удалась: {0}", ex)
                End Try
                _needAddShortname = False
            End If
            Dim updater As New Update395To3950()
            updater.Update(connection)
        End If

    End Sub

    ''' <summary>
    ''' Has no version test of its own; it is reached only from the 3.96 branch of the pre-3.120
    ''' loop.
    ''' </summary>
    Private Sub UpdateMail(ByVal dbVersion As Version, connection As IDbConnection)
        Dim updater As New MailUpdate.MailReplyUpdate
        updater.Update(connection)
        Dim updater1 As New MailUpdate.MailRegistryUpdate
        updater1.Update(connection)
        Dim updater2 As New MailUpdate.MailUpdateReportString
        updater2.Update(connection, dbVersion.ToString)
    End Sub

    Private Sub UpdateAppointments(connection As IDbConnection)
        Dim upd As New AppointmentUpdate.UpdateAppointments()
        upd.Update(connection)
    End Sub

    ''' <summary>
    ''' Builds its updater from the workspace's current manager id and passes no connection.
    ''' </summary>
    Private Sub UpdateFa()
        Dim faups = New FaUpdate.FaUpdater(WorkspaceState.CurrentManagerId)
        Call faups.Update()
    End Sub

    ''' <summary>
    ''' Two-part 3.100 only. 3.100.2 goes to UpdateCourtDocumentsTo31002.
    ''' </summary>
    Private Sub UpdateManagerPasswordsTo3100(ByVal dbVersion As Version, connection As IDbConnection)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 100 AndAlso dbVersion.Build < 0 Then
            Dim updater As New ManagerUpdate.ManagerPasswordsUpdate()
            updater.Update(connection)
        End If
    End Sub

    Private Sub UpdateCourtDocumentsTo31002(ByVal dbVersion As Version, connection As IDbConnection)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 100 AndAlso dbVersion.Build = 2 Then
            Dim upd As New CourtDocumentsUpdate.CourtDocumentsUpdate()
            upd.Update(connection)
        End If
    End Sub

    Private Sub UpdateCourtDocumentsTo3230(dbVersion As Version, connection As IDbConnection, transaction As IDbTransaction)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 230 AndAlso dbVersion.Build < 0 Then
            Dim upd As New CourtDocumentsUpdate.CourtDocumentsUpdateTo3230()
            upd.Update(connection, transaction)
        End If
    End Sub

    ''' <summary>
    ''' 3.230.1 only. The updater takes the connection and transaction in its constructor instead of
    ''' in Update.
    ''' </summary>
    Private Sub PersonalPropertyUpdateMortgagee(dbVersion As Version, connection As IDbConnection, transaction As IDbTransaction)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 230 AndAlso dbVersion.Build = 1 Then
            Dim upd = New ItemList.PersonalPropertyUpdateMortgageeTo32301(connection, transaction)
            upd.Update()

        End If
    End Sub

    ''' <summary>
    ''' Two-part 3.280 only. In the loop it runs after UpdateReportSettingsTo3280.
    ''' </summary>
    Private Sub UpdatePersonalPropertySaleTo3280(dbVersion As Version, connection As IDbConnection, transaction As IDbTransaction)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 280 AndAlso dbVersion.Build < 0 Then
            Dim updater = New ItemList.PersonalPropertyUpdateSale2702To3280(connection, transaction)
            updater.Update()
        End If
    End Sub

    Private Sub UpdateCourtDocumentsTo3290(dbVersion As Version, idb As IDbConnection, transaction As IDbTransaction)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 290 AndAlso dbVersion.Build < 0 Then
            Dim updater As New CourtDocumentsUpdate.CourtDocumentsUpdateTo32900
            updater.UpdateTo32900(idb, transaction)
        End If
    End Sub
    Private Sub UpdateManagerProcedureTo3290(dbVersion As Version, idb As IDbConnection, transaction As IDbTransaction)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 290 AndAlso dbVersion.Build < 0 Then
            Dim updater As New ManagerProcedureUpdate.ManagerProcedureTo32900(idb, transaction)
            updater.Update()
        End If
    End Sub

    ''' <summary>
    ''' Runs for 3.110 and 3.110.2 and receives only the version, no connection or transaction.
    ''' </summary>
    Private Sub UpdateBuildingSum(dbVersion As Version)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 110 Then
            If ((dbVersion.Build < 0) OrElse (dbVersion.Build = 2)) Then
                Dim updater = New BuildingSumUpdate
                updater.Update(dbVersion)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Two-part 3.110 only. At the same release the mail columns, the building sum and this contact
    ''' step run in that order.
    ''' </summary>
    Private Sub UpdateContactsTo3110(ByVal dbVersion As Version, connection As IDbConnection)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 110 AndAlso dbVersion.Build < 0 Then
            Dim upd31102 As New ContactUpdate.Update31002To3110()
            upd31102.Update(connection)
        End If
    End Sub

    Private Sub UpdateTo31102(dbVersion As Version, connection As IDbConnection)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 110 AndAlso dbVersion.Build = 2 Then
            Dim upd31103 As New Update31101To31102()
            upd31103.Update(connection)
        End If
    End Sub

    ''' <summary>
    ''' 3.130.2 only, after the 3.130.2 debtor-account step.
    ''' </summary>
    Private Sub UpdateTo31302(dbVersion As Version, connection As IDbConnection, transaction As IDbTransaction)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 130 AndAlso dbVersion.Build = 2 Then
            Dim updater As New Update31301To31302()
            updater.Update(connection, transaction)
        End If
    End Sub


    Private Sub UpdateTo3140(dbVersion As Version, connection As IDbConnection, transaction As IDbTransaction)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 140 AndAlso dbVersion.Build < 0 Then
            Dim upd As New Update31303To3140()
            upd.Update(connection, transaction)
        End If
    End Sub

    ''' <summary>
    ''' AndAlso binds tighter than OrElse, so this reads as (3.140 two-part) or (3.140.1).
    ''' </summary>
    Private Sub UpdateAppointmentsTo3140(dbVersion As Version, connection As IDbConnection, transaction As IDbTransaction)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 140 AndAlso dbVersion.Build < 0 _
                OrElse
            dbVersion.Major = 3 AndAlso dbVersion.Minor = 140 AndAlso dbVersion.Build = 1 _
            Then
            Dim upd As New AppointmentUpdate.UpdateAppointments31303to3140()
            upd.Update(connection, transaction)
        End If
    End Sub

    ''' <summary>
    ''' Two-part 3.140 only, run last among the 3.140 helpers.
    ''' </summary>
    Private Sub UpdateCourtsTo3140(dbVersion As Version, connection As IDbConnection, transaction As IDbTransaction)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 140 AndAlso dbVersion.Build < 0 Then
            Dim upd As New ContactUpdate.CourtUpdate31303To3140()
            upd.Update(connection, transaction)
        End If
    End Sub

    Private Sub UpdateDebtorDebtAnalyseTo3150(dbVersion As Version, connection As IDbConnection, transaction As IDbTransaction)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 150 AndAlso dbVersion.Build < 0 Then
            Dim upd As New DebtorDebtUpdate.DebtorDebtUpdateAnalyse3140to3150()
            upd.Update(connection, transaction)
        End If
    End Sub

    ''' <summary>
    ''' 3.150.1 only; the two-part 3.150 release uses the previous helper.
    ''' </summary>
    Private Sub UpdateDebtorDebtAnalyseTo31501(dbVersion As Version, connection As IDbConnection, transaction As IDbTransaction)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 150 AndAlso dbVersion.Build = 1 Then
            Dim upd As New DebtorDebtUpdate.DebtorDebtUpdateAnalyse3150to31501()
            upd.Update(connection, transaction)
        End If
    End Sub


    ''' <summary>
    ''' Two-part 3.180. It runs before UpdateDebtorInfoTo3180 for the same release.
    ''' </summary>
    Private Sub UpdateAccountsTo3180(dbVersion As Version, connection As IDbConnection, transaction As IDbTransaction)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 180 AndAlso dbVersion.Build < 0 Then
            Dim upd As New AccountUpdate.Update31701To3180()
            upd.Update(connection, transaction)
        End If
    End Sub

    Private Sub UpdateDataExchangeOptionsTo3190(dbVersion As Version, connection As IDbConnection, transaction As IDbTransaction)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 190 AndAlso dbVersion.Build < 0 Then
            Dim upd As New UserDataExchangeOptionsUpdate.Update31801To31900()
            upd.Update(connection, transaction)
        End If
    End Sub

    ''' <summary>
    ''' Two-part 3.190, after the data-exchange options step of the same release.
    ''' </summary>
    Private Sub UpdateJsonTo3190(dbVersion As Version, connection As IDbConnection, transaction As IDbTransaction)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 190 AndAlso dbVersion.Build < 0 Then
            Dim upd As New JsonUpdate.JsonUpdate31803To3190()
            upd.Update(connection, transaction)
        End If
    End Sub


    ''' <summary>
    ''' The four two-part 3.200 helpers run in loop order: account transactions, item list, debtor
    ''' debt, then mail registry.
    ''' </summary>
    Private Sub UpdateAccountTransactionsTo3200(dbVersion As Version, connection As IDbConnection, transaction As IDbTransaction)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 200 AndAlso dbVersion.Build < 0 Then
            Dim upd As New AccountTransaction.AccountTransactionUpdate3190to3200()
            upd.Update(connection, transaction)
        End If
    End Sub
    Private Sub UpdateItemListTo3200(dbVersion As Version, connection As IDbConnection, transaction As IDbTransaction)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 200 AndAlso dbVersion.Build < 0 Then
            Dim upd As New ItemList.ItemListUpdate3190to3200()
            upd.Update(connection, transaction)
        End If
    End Sub

    Private Sub UpdateDebtorDebtTo3200(dbVersion As Version, connection As IDbConnection, transaction As IDbTransaction)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 200 AndAlso dbVersion.Build < 0 Then
            Dim upd As New DebtorDebt.DebtorDebtUpdate3190to3200()
            upd.Update(connection, transaction)
        End If
    End Sub

    Private Sub UpdatePersonalItemsTo3210(dbVersion As Version, connection As IDbConnection, transaction As IDbTransaction)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 210 AndAlso dbVersion.Build < 0 Then
            Dim upd As New ItemList.PersonalItemToItemList3200To3210()
            upd.Update(connection, transaction)
        End If
    End Sub

    Private Sub UpdateJsonTo3140(dbVersion As Version, connection As IDbConnection, transaction As IDbTransaction)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 140 AndAlso dbVersion.Build < 0 Then
            Dim upd As New JsonUpdate.JsonUpdate31303To3140()
            upd.Update(connection, transaction)
        End If
    End Sub

    Private Sub UpdateMailRegistryTo3200(dbVersion As Version, connection As IDbConnection, transaction As IDbTransaction)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 200 AndAlso dbVersion.Build < 0 Then
            Dim updater As MailUpdate.MailRegistryUpdate31901__3200
            updater = New MailUpdate.MailRegistryUpdate31901__3200
            updater.Update(connection, transaction)
        End If
    End Sub

    Private Sub UpdateAccountTransactionsTo3210(dbVersion As Version, connection As IDbConnection, transaction As IDbTransaction)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 210 AndAlso dbVersion.Build < 0 Then
            Dim upd As New AccountTransaction.AccountTransactionUpdate3200to3210()
            upd.Update(connection, transaction)
        End If
    End Sub

    Private Sub UpdateAccountsTo3210(dbVersion As Version, connection As IDbConnection, transaction As IDbTransaction)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 210 AndAlso dbVersion.Build < 0 Then
            Dim upd As New AccountUpdate.AccountUpdate32001to32100()
            upd.Update(connection, transaction)
        End If
    End Sub

    ''' <summary>
    ''' Acts only at 3.210.0, which is distinct from the two-part 3.210. A non-empty result lists
    ''' procedures with bank-less account movements, and it is shown to the user as a warning in the
    ''' progress text.
    ''' </summary>
    Private Sub UpdateDebtorAccountsTo32100(dbVersion As Version, connection As IDbConnection, transaction As IDbTransaction)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 210 AndAlso dbVersion.Build = 0 Then
            Dim debtorAccountUpdate = New DeptorAccountUpdate.DebtorAccountUpdate3210to32100
            Dim message As String = String.Empty
            message = debtorAccountUpdate.Update(connection, transaction)

            If message <> String.Empty Then
                ReportProgress(_progress, vbCrLf & "Внимание!" & vbCrLf & vbCrLf & "Были обнаружены движения денежных средств по счетам, где не указан банк. Пожалуйста, проверьте параметры счетов должников по следующим процедурам: " & vbCrLf & vbCrLf & message)
            End If

        End If
    End Sub

    ''' <summary>
    ''' Two-part 3.220 only, inside the shared transaction.
    ''' </summary>
    Private Sub UpdateMailTo3220(ByVal dbVersion As Version, connection As IDbConnection, transaction As IDbTransaction)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 220 AndAlso dbVersion.Build < 0 Then
            Dim updater As New MailUpdate.MailUpdate32103to3220()
            Dim message As String = String.Empty
            updater.Update(connection, transaction)
        End If
    End Sub

    ''' <summary>
    ''' Two-part 3.220, run after the mail step and before the mortgagee step of the same release.
    ''' </summary>
    Private Sub RemoveUndefinedPersonalItemsTo3220(ByVal dbVersion As Version, idb As IDbConnection, transaction As IDbTransaction)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 220 AndAlso dbVersion.Build < 0 Then
            Dim updater As New ItemList.PersonalItemRemoveUndefined32103To32200()
            updater.Update(idb, transaction)
        End If
    End Sub

    Private Sub UpdatePersonalPropertyMortgageeTo3220(dbVersion As Version, connection As IDbConnection, transaction As IDbTransaction)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 220 AndAlso dbVersion.Build < 0 Then
            Dim upd As New ItemList.PersonalPropertyUpdateMortgagee32103To32200()
            upd.Update(connection, transaction)
        End If
    End Sub

    Private Sub UpdateWorkersTo3220(dbVersion As Version, idb As IDbConnection, transaction As IDbTransaction)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 220 AndAlso dbVersion.Build < 0 Then
            Dim updater As New ContactUpdate.WorkerUpdate32104To3220()
            Dim message As String = String.Empty
            updater.Update(idb, transaction)
        End If
    End Sub

    Private Sub UpdateMeetingsTo3220(dbVersion As Version, connection As IDbConnection, transaction As IDbTransaction)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 220 AndAlso dbVersion.Build < 0 Then
            Dim upd As New MettingUpdate.MettingUpdate32104to3220()
            upd.Update(connection, transaction)
        End If
    End Sub

    Private Sub UpdateDebtorDebtTo3220(ByVal dbVersion As Version, connection As IDbConnection, transaction As IDbTransaction)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 220 AndAlso dbVersion.Build < 0 Then
            Dim upd As New DebtorDebt.DebtorDebtUpdate32104to3220()
            upd.Update(connection, transaction)
        End If
    End Sub

    Private Sub UpdateDebtorsDebtTo3250(dbVersion As Version, connection As IDbConnection, transaction As IDbTransaction)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 250 AndAlso dbVersion.Build < 0 Then
            Dim upd As New DebtorDebt.DeptorsDebt3240To3250()
            upd.Update(connection, transaction)
        End If
    End Sub


    ''' <summary>
    ''' Skipped for enterprise installations even at the two-part 3.250.
    ''' </summary>
    Private Sub UpdateManagerDebtorsTo3250(dbVersion As Version, connection As IDbConnection, transaction As IDbTransaction)
        If Not Common.Common.g_IsEnterprise AndAlso dbVersion.Major = 3 AndAlso dbVersion.Minor = 250 AndAlso dbVersion.Build < 0 Then
            Dim upd As New ManagerDeptorUpdate.ManagerDeptorUpdate3240__3250()
            upd.Update(connection, transaction)
        End If
    End Sub

    Private Sub UpdateTo3220(dbVersion As Version, connection As IDbConnection, transaction As IDbTransaction)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 220 AndAlso dbVersion.Build Then
        End If
    End Sub

    ''' <summary>
    ''' Two-part 3.230. Passes the release date from the version list and the enterprise flag
    ''' through to the updater.
    ''' </summary>
    Private Sub UpdateAppointmentsAssigneeTo3230(dbVersion As Version, connection As IDbConnection, transaction As IDbTransaction, dateRelease As Date, isEnterprise As Boolean)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 230 AndAlso dbVersion.Build < 0 Then
            Dim upd As New AppointmentUpdate.UpdateAppointmentsAssigneeAndHistories32300(dateRelease, isEnterprise)
            upd.Update(connection, transaction)
        End If
    End Sub

    Private Sub UpdateAppointmentsTo32301(dbVersion As Version, connection As IDbConnection, transaction As IDbTransaction, isEnterprise As Boolean)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 230 AndAlso dbVersion.Build = 1 Then
            Dim upd As New AppointmentUpdate.UpdateAppointments32300to32301(isEnterprise)
            upd.Update(connection, transaction)
        End If
    End Sub

    ''' <summary>
    ''' Two-part 3.230. A non-empty result lists the debtors whose object location field was filled
    ''' in. It is sent as one multi-line progress message, with a period after the list.
    ''' </summary>
    Private Sub UpdateItemListTo3230(dbVersion As Version, connection As IDbConnection, transaction As IDbTransaction)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 230 AndAlso dbVersion.Build < 0 Then
            Dim upd As New ItemList.ItemListTo32300(connection, transaction)
            Dim info = upd.Update
            If (Not String.IsNullOrEmpty(info)) Then
                Dim sb As New StringBuilder
                sb.AppendLine()
                sb.AppendLine("В объектах конкурсной массы было заполнено поле ""Местоположение объекта"" по следующим должникам:")
                sb.Append(info)
                sb.AppendLine(".")
                sb.AppendLine("Подробнее смотрите по адресу: https://help.dordador.example/ama.php?id=10")
                ReportProgress(_progress, sb.ToString())
            End If
        End If
    End Sub

    Private Sub UpdateDebtorsDebtTo3230(dbVersion As Version, connection As IDbConnection, transaction As IDbTransaction)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 230 AndAlso dbVersion.Build < 0 Then
            Dim upd As New DebtorDebt.DeptorsDebtTo32300(connection, transaction)
            upd.Update()
        End If
    End Sub

    ''' <summary>
    ''' Two-part 3.230. The updater takes the connection and transaction in its constructor.
    ''' </summary>
    Private Sub UpdateDataExchangeTo3230(dbVersion As Version, connection As IDbConnection, transaction As IDbTransaction)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 230 AndAlso dbVersion.Build < 0 Then
            Dim upd As New UserDataExchangeOptionsUpdate.DataExchangeTo32300(connection, transaction)
            upd.Update()
        End If
    End Sub

    ''' <summary>
    ''' Two-part 3.240 only, inside the shared transaction.
    ''' </summary>
    Private Sub UpdateCreditorClaimsTo3240(dbVersion As Version, connection As IDbConnection, transaction As IDbTransaction)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 240 AndAlso dbVersion.Build < 0 Then
            Dim upd As New CreditorClaimUpdate.CreditorClaimUpdate32301to3240()
            upd.Update(connection, transaction)
        End If
    End Sub

    Private Sub UpdateDataExchangeTo3250(dbVersion As Version, connection As IDbConnection, transaction As IDbTransaction)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 250 AndAlso dbVersion.Build < 0 Then
            Dim upd As New UserDataExchangeOptionsUpdate.DataExchangeTo32500(connection, transaction)
            upd.Update()
        End If
    End Sub

    Private Sub UpdateManagerProcedureTo3260(dbVersion As Version, connection As IDbConnection, transaction As IDbTransaction)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 260 AndAlso dbVersion.Build < 0 Then
            Dim upd As New ManagerProcedureUpdate.ManagerProcedureTo32600()
            upd.Update(connection, transaction)
        End If
    End Sub

    Private Sub UpdateDebtorDebtTo3260(dbVersion As Version, connection As IDbConnection, transaction As IDbTransaction)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 260 AndAlso dbVersion.Build < 0 Then
            Dim upd As New DebtorDebt.DebtorDebtTo3260()
            upd.Update(connection, transaction)
        End If
    End Sub

    Private Sub UpdateItemListTo3260(dbVersion As Version, connection As IDbConnection, transaction As IDbTransaction)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 260 AndAlso dbVersion.Build < 0 Then
            Dim upd As New ItemList.ItemListTo3260()
            upd.Update(connection, transaction)
        End If
    End Sub

    Private Sub UpdateMailTo3260(dbVersion As Version, connection As IDbConnection, transaction As IDbTransaction)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 260 AndAlso dbVersion.Build < 0 Then
            Dim upd As New MailUpdate.MailTo3260()
            upd.Update(connection, transaction)
        End If
    End Sub

    Private Sub UpdateContactRegionsTo3260(dbVersion As Version, connection As IDbConnection, transaction As IDbTransaction)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 260 AndAlso dbVersion.Build < 0 Then
            Dim upd As New ContactUpdate.ContactRegionsUpdateTo32600()
            upd.Update(connection, transaction)
        End If
    End Sub

    ''' <summary>
    ''' At 3.260.1, lists the procedures whose debt recovery sums need checking. Names ["A", "B"]
    ''' become " - A," and " - B" on two lines. An empty list reports nothing.
    ''' </summary>
    Private Sub CheckDebtorsDebtWarningTo32601(dbVersion As Version, connection As IDbConnection, transaction As IDbTransaction)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 260 AndAlso dbVersion.Build = 1 Then
            Dim exactWarningUpdater As New DebtorDebt.DebtorsDebtExactWarningTo32601()
            Dim managerProcedureNameList = exactWarningUpdater.GetWarningManagerProcedureNames(connection, transaction)
            If Not managerProcedureNameList.Any Then
                Exit Sub
            End If
            Dim stringSeparator = $",{vbCrLf} - "
            ReportProgress(_progress, String.Empty)
            ReportProgress(_progress, $"ВНИМАНИЕ: Проверьте суммы взыскания дебиторской задолженности в разделе ""Конкурсная масса"" по следующим процедурам:")
            ReportProgress(_progress, $" - {String.Join(stringSeparator, managerProcedureNameList)}")
            ReportProgress(_progress, String.Empty)
        End If
    End Sub

    ''' <summary>
    ''' Two-part 3.270 only.
    ''' </summary>
    Private Sub UpdateDebtorSpouseTo3270(dbVersion As Version, connection As IDbConnection, transaction As IDbTransaction)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 270 AndAlso dbVersion.Build < 0 Then
            Dim upd As New DebtorUpdate.DebtorSpouseJsonTo32700()
            upd.Update(connection, transaction)
        End If
    End Sub

    ''' <summary>
    ''' Two-part 3.280. Changes application settings, not database rows. Every report-section flag
    ''' listed is set to the same value: True when AdvancedVU is on, otherwise False.
    ''' </summary>
    Private Sub UpdateReportSettingsTo3280(dbVersion As Version, connection As IDbConnection, transaction As IDbTransaction)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 280 AndAlso dbVersion.Build < 0 Then
            If Common.Settings.Instance.AdvancedVU = True Then

                Common.Settings.Instance.ManReportNShowExpenseSection = True
                Common.Settings.Instance.ManReportNShowCurrentClaimsSection = True
                Common.Settings.Instance.ManReportNShowActionReportSection = True
                Common.Settings.Instance.ManReportNShowCompleteMeetingsSection = True
                Common.Settings.Instance.ManReportNShowOtherDataSection = True
                Common.Settings.Instance.ManReportNShowSubsidiarySection = True
                Common.Settings.Instance.ManReportKPShowCurrentClaimsSection = True
                Common.Settings.Instance.ManReportKPShowActionReportSection = True
                Common.Settings.Instance.ManReportKPShowCompleteMeetingsSection = True
                Common.Settings.Instance.ManReportKPShowOtherDataSection = True
                Common.Settings.Instance.ManReportRDShowExpenseSection = True
                Common.Settings.Instance.ManReportRDShowActionReportSection = True
                Common.Settings.Instance.ManReportRDShowCompleteMeetingsSection = True
                Common.Settings.Instance.ManReportRDShowOtherDataSection = True
                Common.Settings.Instance.ManReportRIShowActionReportSection = True
                Common.Settings.Instance.ManReportRIShowCompleteMeetingsSection = True
                Common.Settings.Instance.ManReportRIShowOtherDataSection = True
                Common.Settings.Instance.ManReportRIShowLivingWageSection = True
                Common.Settings.Instance.ManReportODShowCurrentClaimsSection = True
                Common.Settings.Instance.ManReportODShowActionReportSection = True
                Common.Settings.Instance.ManReportODShowCompleteMeetingsSection = True
                Common.Settings.Instance.ManReportODShowOtherDataSection = True

            Else
                Common.Settings.Instance.ManReportNShowExpenseSection = False
                Common.Settings.Instance.ManReportNShowCurrentClaimsSection = False
                Common.Settings.Instance.ManReportNShowActionReportSection = False
                Common.Settings.Instance.ManReportNShowCompleteMeetingsSection = False
                Common.Settings.Instance.ManReportNShowOtherDataSection = False
                Common.Settings.Instance.ManReportNShowSubsidiarySection = False
                Common.Settings.Instance.ManReportKPShowCurrentClaimsSection = False
                Common.Settings.Instance.ManReportKPShowActionReportSection = False
                Common.Settings.Instance.ManReportKPShowCompleteMeetingsSection = False
                Common.Settings.Instance.ManReportKPShowOtherDataSection = False
                Common.Settings.Instance.ManReportRDShowExpenseSection = False
                Common.Settings.Instance.ManReportRDShowActionReportSection = False
                Common.Settings.Instance.ManReportRDShowCompleteMeetingsSection = False
                Common.Settings.Instance.ManReportRDShowOtherDataSection = False
                Common.Settings.Instance.ManReportRIShowActionReportSection = False
                Common.Settings.Instance.ManReportRIShowCompleteMeetingsSection = False
                Common.Settings.Instance.ManReportRIShowOtherDataSection = False
                Common.Settings.Instance.ManReportRIShowLivingWageSection = False
                Common.Settings.Instance.ManReportODShowCurrentClaimsSection = False
                Common.Settings.Instance.ManReportODShowActionReportSection = False
                Common.Settings.Instance.ManReportODShowCompleteMeetingsSection = False
                Common.Settings.Instance.ManReportODShowOtherDataSection = False
            End If

        End If
    End Sub

    ''' <summary>
    ''' Called only for PostgreSQL superusers, inside the release transaction.
    ''' </summary>
    Private Sub UpdatePermissions(connection As IDbConnection, transaction As IDbTransaction)
        Dim upd As New PGPermissionsUpdate.PermissionsUpdate()
        upd.Update(connection, transaction)
    End Sub

    ''' <summary>
    ''' Attaches the command to the transaction only when one is given. With Nothing, the statement
    ''' commits by itself.
    ''' </summary>
    Private Sub ExecuteSql(connection As IDbConnection, sql As String, Optional ByVal transaction As IDbTransaction = Nothing)
        Dim command As IDbCommand = connection.CreateCommand()
        command.CommandText = sql
        If (transaction IsNot Nothing) Then
            command.Transaction = transaction
        End If
        command.ExecuteNonQuery()
    End Sub

    ''' <summary>
    ''' The backup is named "ama_" plus the current time as yyyy-MM-dd_HH-mm-ss, with extension mdb
    ''' or backup. The folder is created if missing. File.Copy does not overwrite, so a file with
    ''' the same timestamped name makes the step fail. numStepsForMove is the progress share it
    ''' adds.
    ''' </summary>
    Private Sub BackupOldDatabase(ByVal numStepsForMove As Integer, ByVal backupFolder As String, ByVal bakFile As String)
        ReportProgress(_progress, "Копирование старой базы данных в папку «Резервные копии»")

        Dim bak_file As String = ""

        Dim extension As String = IIf(Common.Settings.Instance.DBConnectionType = "MA", "mdb", "backup")

        Try
            Dim dt As DateTime = DateTime.Now
            Dim file_name As String = String.Format("ama_{0}.{1}", dt.ToString("yyyy-MM-dd_HH-mm-ss"), extension)
            If Not IO.Directory.Exists(backupFolder) Then
                IO.Directory.CreateDirectory(backupFolder)
            End If
            bak_file = IO.Path.Combine(backupFolder, file_name)

            IO.File.Copy(bakFile, bak_file)

            _progress += numStepsForMove
        Catch ex As Exception
            Throw New Exception(String.Format("Ошибка при копировании старой базы в папку «Резервные копии» '{0}'", bak_file), ex)
        End Try
    End Sub

    ''' <summary>
    ''' Runs after BackupOldDatabase, so the old .mdb is already saved when the temp copy overwrites
    ''' it. numStepsForCopy is the progress share it adds.
    ''' </summary>
    Private Sub ReplaceDatabaseWithUpdated(ByVal numStepsForCopy As Integer)
        ReportProgress(_progress, "Переносим обновленную базу на место старой")

        Try
            IO.File.Copy(_tempDbPath, Common.Settings.Instance.AConnectedDBPath, True)
            _progress += numStepsForCopy
        Catch ex As Exception
            Throw New Exception("Ошибка при переносе обновленной базы на место старой", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Manifest resource names carry a namespace prefix, so the search matches names by suffix, and
    ''' the first one ending with the requested file name wins. A missing script throws before any
    ''' SQL runs.
    ''' </summary>
    Private Function GetUpdateScriptStream(ByVal updateFileName As String) As IO.Stream
        Dim res As String = Nothing
        Dim stream As IO.Stream = Nothing

        For Each name In Me.GetType().Assembly.GetManifestResourceNames()
            If (name.EndsWith(updateFileName)) Then
                res = name
                Exit For
            End If
        Next

        If (res IsNot Nothing) Then
            stream = Me.GetType().Assembly.GetManifestResourceStream(res)
        End If

        If (stream Is Nothing OrElse res Is Nothing) Then
            Throw New Exception(String.Format("Ошибка в программе. Не найден скрипт обновления {0}, обратитесь к разработчикам.", updateFileName))
        End If

        Return stream
    End Function

    ''' <summary>
    ''' Builds the chain by repeatedly asking for the release after the current one until reaching
    ''' toVersion. From 3.130 to 3.140 over a list [3.130, 3.130.2, 3.140], it returns [3.130.2,
    ''' 3.140]. A gap in the list throws with the version where the chain broke.
    ''' </summary>
    Private Function GetReleasesForUpdate(ByVal fromVersion As Common.AMAVersion, ByVal toVersion As Common.AMAVersion) As List(Of Common.VersionRelease)
        Dim updRelease As New List(Of Common.VersionRelease)

        Dim tmp_version As Common.AMAVersion = fromVersion
        Do While tmp_version.Version < toVersion.Version
            Dim tmp_release As Common.VersionRelease = GetNextRelease(tmp_version)
            If (tmp_release Is Nothing) Then
                Throw New Exception(String.Format("Ошибка в программе. Не найден скрипт обновления с версии {0}, обратитесь к разработчикам.", tmp_version.ToString))
            End If
            updRelease.Add(tmp_release)
            tmp_version = tmp_release.DBVersion
        Loop

        Return updRelease
    End Function

    ''' <summary>
    ''' Finds the entry equal to the given version and returns the first later entry with a
    ''' different version, skipping repeats. It returns Nothing when the version is absent or has no
    ''' successor.
    ''' </summary>
    Private Function GetNextRelease(ByVal versionRelease As Common.AMAVersion) As Common.VersionRelease
        Dim findCurRelease As Boolean = False
        For i As Integer = 0 To _versionReleases.Count - 1
            If (_versionReleases(i).DBVersion.Version = versionRelease.Version) Then
                findCurRelease = True
            End If
            If (findCurRelease) Then
                If (_versionReleases(i).DBVersion.Version = versionRelease.Version) Then
                Else
                    Return _versionReleases(i)
                End If
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' While the confirmation dialog is open, this waits for the answer instead of letting the
    ''' worker run ahead, and then returns that answer.
    ''' </summary>
    Private Function IsCancelled() As Boolean
        If _isWaitingConfirm Then
            _waitHandle.WaitOne()
        End If
        Return _isCancelled
    End Function

    ''' <summary>
    ''' _isWaitingConfirm is raised before the dialog is shown, so a check made during the dialog
    ''' waits for the result. The event is auto-reset, and a signal left by an earlier Set with no
    ''' waiter is cleared before the dialog opens.
    ''' </summary>
    Public Function ConfirmCancel() As Boolean
        _waitHandle.Reset()
        _isWaitingConfirm = True
        ' The answer overwrites the flag, so choosing No also clears any earlier cancel.
        _isCancelled = Common.Alert.YesNo(Nothing, "Вы действительно хотите прервать процесс?")
        _isWaitingConfirm = False
        _waitHandle.Set()
        Return _isCancelled
    End Function

    ''' <summary>
    ''' Progress starts at 0 with a blank line after the heading.
    ''' </summary>
    Private Sub ReportUpdateStarted()
        _log.InfoFormat("Update database started: from {0} to {1}", _fromVersion, _toVersion)

        ReportProgress(0, "Запуск обновления базы данных...")
        ReportProgress(0, "")
    End Sub

    ''' <summary>
    ''' Reports 100 whatever the counter reached; a PostgreSQL run counts only about 90 because it
    ''' has no file swap.
    ''' </summary>
    Private Sub ReportUpdateFinished()
        _log.InfoFormat("Update database finished. Version {0}", _toVersion)

        ReportProgress(100, "")
        ReportProgress(100, "Обновление базы данных завершено.")
    End Sub

    ''' <summary>
    ''' Reports the error at 100 so the progress display ends. The message comes from the outermost
    ''' exception, which is often a wrapper naming the failed stage.
    ''' </summary>
    Private Sub ReportUpdateError(ByVal message As String, ByVal exception As Exception)
        _log.Error(message, exception)

        ReportProgress(100, "")
        ReportProgress(100, message)
        ReportProgress(100, "ВНИМАНИЕ! Произошла ошибка. База данных не обновлена!")
    End Sub

    ''' <summary>
    ''' RaiseEvent calls handlers synchronously on the calling thread. During RunUpdate that is the
    ''' worker thread, unlike ProgressChanged, which BackgroundWorker raises on the thread that
    ''' started it.
    ''' </summary>
    Protected Sub OnChangeStatus(ByVal status As Integer)
        RaiseEvent ChangeStatus(Me, status)
    End Sub

End Class
End Namespace
