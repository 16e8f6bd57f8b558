' Backs the administration window. Each command id the form raises is first gated by
' EnabledCommand, which weighs the workspace's database status against the registration state;
' DoCommand then sends it to a handler under a wait cursor and shows any exception in an error
' box. Most handlers open a dialog or change the database or file-store paths through Settings,
' then call DoRefresh so the form redraws. The shared DoUpdateDB path runs, in order, a version
' check, a status check, a local-mode check, a replica warning on MSAccess, a connection-count
' prompt and a PostgreSQL permission check before the update wizard. Data moves run on a worker
' thread in the nested MoveData, which reports progress through ProcArgs to a modal progress form.
Imports System.Text
Imports OBVEVO.Common
Imports OBVEVO.Common.CS
Imports WinAPIWrapper = OBVEVO.Common.CS.WinAPIWrapper
Imports OBVEVO.Data
Imports GARTARO.Data.CS.Maintenance
Imports GARTARO.Data.CS.Maintenance.BO
Imports System.IO
Imports OBVEVO.Common.Util
Imports OBVEVO.Data.DB
Imports OBVEVO.Data.BO
Imports System.Threading
Imports log4net
Imports OBVEVO.Common.CS.Sys
Imports OBVEVO.Data.CS.Bus
Imports System.ComponentModel
Imports OBVEVO.Common.Service
Imports OBVEVO.UIBase
Imports OBVEVO.Common.CS.Log
Imports OBVEVO.Data.CS
Imports CreditorClaims

Namespace OBVEVO.ServiceAdmin
    ''' <summary>
    ''' Controller bound to an IView whose State must be an AdminState. Every handler reaches the
    ''' admin form through that state. The shared members DoUpdateDB, SetDB and SetFM are also used
    ''' without an instance, for example from MoveData's worker thread.
    ''' </summary>
    Public Class AdminController
        Inherits AMABaseController

#Region "Member"
        'config current
        Private log As ILog = LogManager.GetLogger(GetType(AdminController))
        'command current
        Private m_CurrentCommand As String

#End Region

#Region "Constructor"

        Public Sub New(ByVal view As IView)
            MyBase.New(view)
        End Sub
#End Region

#Region "Properties"

        ''' <summary>
        ''' DirectCast means a view whose State is not an AdminState throws InvalidCastException on
        ''' every access, which would break each handler that touches the form.
        ''' </summary>
        Public ReadOnly Property AdminState() As AdminState
            Get
                Return DirectCast(View.State, AdminState)
            End Get
        End Property

#End Region
#Region "Overrides"

        ''' <summary>
        ''' Answers per command id from the current status, read with GetStatusDB(False), and the
        ''' registration state. Example: a pure-trial workspace with status Ok, no move in progress
        ''' and MaxTrialDate yesterday gets True for BackupDB and RunManagerKeys but False for
        ''' RunAMA, CompactDB and RestoreBackupDB.
        ''' </summary>
        Public Overrides Function EnabledCommand(ByVal dificationId As String) As Boolean
            Dim status As StatusDB = WorkspaceState.GetStatusDB(False)
            ' While data is being moved, Ok does not count as ready. This disables
            ' compaction and restore, and the key manager too unless an update is pending.
            Dim isWaitConnect As Boolean = status = StatusDB.Ok AndAlso (Not AdminState.IsMoveData)
            Dim isUpdate As Boolean = status = StatusDB.UpdateNeeded
            ' Every status except ConnectionError and NotExist counts as ready, including
            ' UpdateNeeded and OldVersion, so a backup can still be taken while an update is
            ' pending.
            Dim isReadyData As Boolean = (status <> StatusDB.ConnectionError) AndAlso (status <> StatusDB.NotExist)

            Select Case WorkspaceState.GetStatusRegistred
                ' An unregistered workspace may only back up and open the key manager; the other
                ' listed commands are refused whatever the status.
                Case WorkContext.StatusRegistred.NotRegistred
                    Select Case dificationId
                        Case "UpdatedDB" : Return False
                        Case "RunAMA" : Return False
                        Case "CompactDB" : Return False
                        Case "BackupDB" : Return isReadyData
                        Case "RestoreBackupDB" : Return False
                        Case "RunManagerKeys"
                            Return isWaitConnect OrElse isUpdate
                    End Select
                Case WorkContext.StatusRegistred.IsSupported
                    Select Case dificationId
                        ' Updating needs both a pending update and WorkspaceState.IsLegalUpdate;
                        ' either alone disables the command.
                        Case "UpdatedDB" : Return isUpdate AndAlso WorkspaceState.IsLegalUpdate
                        Case "RunAMA" : Return True
                        Case "CompactDB" : Return isWaitConnect
                        Case "BackupDB" : Return isReadyData
                        Case "RestoreBackupDB" : Return isWaitConnect
                        Case "RunManagerKeys"
                            Return isWaitConnect OrElse isUpdate
                    End Select
                ' Both trial states compare MaxTrialDate with the current time, so these commands
                ' close once that moment passes, whichever of the two states applies.
                Case WorkContext.StatusRegistred.PureTrial, WorkContext.StatusRegistred.PureTrialExpired
                    Select Case dificationId
                        Case "UpdatedDB" : Return False
                        Case "RunAMA" : Return WorkspaceState.MaxTrialDate >= Date.Now
                        Case "CompactDB" : Return isWaitConnect AndAlso WorkspaceState.MaxTrialDate >= Date.Now
                        Case "BackupDB" : Return isReadyData
                        Case "RestoreBackupDB" : Return isWaitConnect AndAlso WorkspaceState.MaxTrialDate >= Date.Now
                        Case "RunManagerKeys"
                            Return isWaitConnect OrElse isUpdate
                    End Select
                ' These two states get exactly the same answers as IsSupported.
                Case WorkContext.StatusRegistred.NotSupported, WorkContext.StatusRegistred.IsSupportedExpired
                    Select Case dificationId
                        Case "UpdatedDB" : Return isUpdate AndAlso WorkspaceState.IsLegalUpdate
                        Case "RunAMA" : Return True
                        Case "CompactDB" : Return isWaitConnect
                        Case "BackupDB" : Return isReadyData
                        Case "RestoreBackupDB" : Return isWaitConnect
                        Case "RunManagerKeys"
                            Return isWaitConnect OrElse isUpdate
                    End Select
            End Select

            ' Reached for ids not named in the matched branch, such as UserListDB, Refresh or
            ' MoveData, and for any unmatched registration state, so those are never refused here.
            Return True
        End Function

        ''' <summary>
        ''' Refused commands return before the cursor changes. The Finally restores the default
        ''' cursor whether the handler returns or throws, and exceptions are shown with
        ''' Alert.ShowErrorBox rather than passed to the caller.
        ''' </summary>
        Public Overrides Sub DoCommand(ByVal dificationId As String)
            m_CurrentCommand = dificationId
            If Not EnabledCommand(dificationId) Then Exit Sub

            AdminState.AdminForm.Cursor = Cursors.WaitCursor
            Try
                Select Case dificationId

                    Case "BackupDB" : DoBackupDB()
                    Case "RestoreBackupDB" : DoRestoreBackupDB()
                    Case "RunAMA" : RunAMA()
                    Case "CompactDB" : DoCompactDB()
                    Case "UserListDB" : DoUserListDB()
                    Case "DialogDBFile" : DialogDBFile()
                    Case "DialogFMFolder" : DialogFMFolder()
                    Case "RunWizardDB" : RunWizardDB()
                    Case "RunManagerKeys" : RunManagerKeys()
                    Case "RunFillDataDordadorRu" : RunFillDataDordadorRu()
                    Case "UpdatedDB" : DoUpdateDB()
                    Case "ResetDefault" : DoResetDefault()
                    Case "Refresh" : DoRefresh()
                    Case "MoreUserDB" : DoMoreUserDB()
                    Case "ServiceCenter" : DoServiceCenter()
                    Case "ServiceUpdate" : DoServiceUpdate()
                    Case "MoveData" : DoMoveData()
                    Case "ResetMasterDB" : DoResetMasterDB()
                    Case "MailToSupport" : DoMailToSupport()
                    Case "OpenFormDBSettings" : DoOpenFormDbSettings()
                    ' Unknown ids get here because EnabledCommand returns True for any id it does
                    ' not list.
                    Case Else
                        Alert.Warning(Nothing, "Команда " & dificationId & " пока не реализована!")
                End Select
            Catch ex As Exception
                Alert.ShowErrorBox(ex)
            Finally
                AdminState.AdminForm.Cursor = Cursors.Default
            End Try
        End Sub
#End Region

#Region "Commands"

        Public Sub DoCreateDB()
        End Sub

        ''' <summary>
        ''' Shows the backup wizard modally. On OK it reports the zip path read from the wizard's
        ''' TextBoxPathZip and redraws; Cancel leaves everything as it was, with no refresh.
        ''' </summary>
        Public Sub DoBackupDB()
            Dim eEfrsbSetting As New BackupWizardForm()
            If (eEfrsbSetting.ShowDialog() = DialogResult.OK) Then
                Alert.Info(AdminState.AdminForm, "Резервная копия базы данных успешно создана:" & vbNewLine & vbNewLine & _
                eEfrsbSetting.TextBoxPathZip.Text & vbNewLine & vbNewLine & _
                "Рекомендуем сохранить ее в надежном месте.")
                ' Backup path and date are written to the database only when the status is
                ' Ok. In any other state the backup file exists but is not recorded.
                If WorkspaceState.GetStatusDB(True) = StatusDB.Ok Then
                    SystemBO.SetSystemTableValue("PATHBACKUP", eEfrsbSetting.TextBoxPathZip.Text)
                    ' Stored as text formatted with the ru-RU culture, so the stored date is in
                    ' that culture's layout no matter how the machine is set.
                    SystemBO.SetSystemTableValue("DATEBACKUP", Date.Now.ToString(Globalization.CultureInfo.CreateSpecificCulture("ru-RU")))
                End If
                DoRefresh()
            End If
        End Sub

        ''' <summary>
        ''' Starts the main program only when the shared update returned True and a fresh status
        ''' read is no longer UpdateNeeded; every other outcome just redraws the form.
        ''' </summary>
        Public Sub DoUpdateDB()
            If (DoUpdateDB(AdminState.AdminForm) AndAlso WorkspaceState.GetStatusDB(True) <> StatusDB.UpdateNeeded) Then
                RunAMA()
            Else
                DoRefresh()
            End If
        End Sub

        ''' <summary>
        ''' Returns True only when UpdateDB ends with the status Ok. Every other path returns False,
        ''' usually after a message. The exceptions are the local-mode and declined-replica paths,
        ''' which return a fresh test of whether the status is still UpdateNeeded.
        ''' </summary>
        Public Shared Function DoUpdateDB(ByVal troller As IWin32Window) As Boolean
            ' Databases below 1.72.0 are refused outright. For example, 1.71.9 fails this
            ' comparison while 1.72.0 goes on to the status checks.
            If WorkspaceState.ConnectedDBVersion.Version < New Version(1, 72, 0) Then
                Alert.Warning(troller, String.Format("Текущая версия базы данных {0}, ее нельзя обновить до последней." & vbNewLine & "Нужно установить программу ранней версии (от 2.0.0 до 2.2.0).", WorkspaceState.ConnectedDBVersion.ToString))
                Return False
            End If


            ' Used only in the connection-error message: the file path on MSAccess, otherwise a
            ' PostgreSQL\ prefix plus the database name. IIf evaluates both arms, so both settings
            ' are read either way.
            Dim dbSource As String = CType(IIf(DB.GetConnectionType(DB.g_Connection) = DBConnectionType.MSAccess, Settings.Instance.AConnectedDBPath, "PostgreSQL\" + Settings.Instance.PGDBName), String)

            Dim status As StatusDB = WorkspaceState.GetStatusDB(True)
            If status = StatusDB.ConnectionError Then
                Alert.Warning(troller, "Невозможно открыть базу данных:" & vbNewLine & dbSource)
                Return False
            ElseIf status = StatusDB.NotExist Then
                Alert.Warning(troller, "База данных не найдена")
                Return False
            ElseIf status = StatusDB.Ok Then
                Alert.Info(troller, "Обновление не требуется")
                Return False
            ElseIf status = StatusDB.OldVersion Then
                Alert.Warning(troller, "Вы пытаетесь подключиться к новой базе данных из старой версии программы!" & vbNewLine & "Необходимо обновить программу")
                Return False
            ElseIf status = StatusDB.UpdateNeeded Then

                If Settings.Instance.IsLocalDB Then
                    Alert.Info(troller, "Перед обновлением необходимо перейти в основной режим.")
                    ' The result is a fresh status test, so it is True while the update is still
                    ' pending. The instance DoUpdateDB then re-reads the status, still sees
                    ' UpdateNeeded, and only redraws.
                    Return WorkspaceState.GetStatusDB(True) = StatusDB.UpdateNeeded
                End If

                'проверка рабочих баз
                Dim replicaAccepted As Boolean = False
                Try
                    If DB.GetConnectionType(DB.g_Connection) = DBConnectionType.MSAccess Then
                        Dim com As IDbCommand = DB.g_Connection.CreateCommand()
                        ' Only the first row of ReplicaBase is read. A positive replicaBase_Count
                        ' triggers the warning, while an empty table or a zero count falls through
                        ' to the general confirmation below.
                        com.CommandText = "Select replica_id, replicaBase_Count From ReplicaBase"
                        Using Reader As IDataReader = com.ExecuteReader()
                            If Reader.Read() AndAlso CType(Reader("replicaBase_Count"), Integer) > 0 Then
                                If Alert.YesNo(troller, "Существуют не синхронизированные автономные базы. После обновления синхронизация с ними будет невозможна." & vbNewLine & _
                                                       "Произвести обновление базы данных?") Then
                                    replicaAccepted = True
                                    ' The second command is built while the reader is still open,
                                    ' because replica_id is read from it for the parameter. The
                                    ' positional ? markers take parameters in the order they are
                                    ' added: the count first, then the id.
                                    com = DB.g_Connection.CreateCommand()
                                    com.CommandText = "UPDATE ReplicaBase SET replicaBase_Count = ? WHERE replica_id = ?"
                                    Dim param As IDbDataParameter
                                    param = com.CreateParameter()
                                    param.DbType = DbType.Int32
                                    ' Zeroing the count for this replica id means a later read of
                                    ' this row no longer finds a positive replicaBase_Count.
                                    param.Value = 0
                                    Dim param2 As IDbDataParameter
                                    param2 = com.CreateParameter()
                                    param2.DbType = DbType.Guid
                                    param2.Value = CType(Reader("replica_id"), Guid)
                                    com.Parameters.Add(param)
                                    com.Parameters.Add(param2)
                                    com.ExecuteNonQuery()
                                    ' Runs the wizard at once and skips the connection-count
                                    ' prompt; the PostgreSQL permission check does not apply on
                                    ' this MSAccess branch anyway.
                                    Return UpdateDB(troller)
                                Else
                                    Return WorkspaceState.GetStatusDB(True) = StatusDB.UpdateNeeded
                                End If
                            End If
                        End Using
                    End If
                Catch ex As Exception
                    ' A failing replica check is only logged, and the flow continues to the normal
                    ' confirmation below. A failure after the user accepted the update ends it here.
                    LogManager.GetLogger(GetType(AdminController)).Error(ex)
                    If replicaAccepted Then
                        Alert.ShowErrorBox(ex)
                        Return False
                    End If
                End Try

                ' Counts the entries in the list, which DoUserListDB lays out as one line per
                ' computer with its own connection number. So this is a number of entries, not a
                ' sum of connections.
                Dim count As Integer = LegacyBO.GetActiveUserList.Count
                Dim shouldUpdate As Boolean = False

                If count > 1 Then
                    ' Есть открытые соединения к БД, отличные от текущего
                    Dim updateText As String = GetMultipleConnectionsUpdateText(count)
                    shouldUpdate = Alert.YesNo(troller, updateText)
                Else
                    Dim sb As New StringBuilder
                    sb.AppendLine("Версия базы данных программы требует обновления.")
                    sb.AppendLine("Обновить базу данных?")
                    ' The single-user prompt carries the icon of MainForm2, read from its
                    ' resources under the $this.Icon key.
                    Dim icon As Icon = CType(New ComponentResourceManager(GetType(MainForm2)).GetObject("$this.Icon"), Icon)
                    shouldUpdate = Alert.YesNo(troller, sb.ToString, icon)
                End If
                If shouldUpdate Then

                    ' The permission check runs only on PostgreSQL; MSAccess goes straight to the
                    ' wizard once the user agrees.
                    If DB.GetConnectionType(DB.g_Connection) = DBConnectionType.PostgreSQL Then

                        Dim currentuser As String = Settings.Instance.PGDBUser
                        Dim dbname As String = Settings.Instance.PGDBName

                        ' Checked for the user name held in settings. On failure the message names
                        ' the database from settings, and the update does not start.
                        If Not PGPermissionsBO.HasPermissionToUpdateDB(DB.g_Connection, currentuser) Then
                            Dim sb As New StringBuilder()
                            sb.Append("У вас недостаточно прав для обновления базы данных.")
                            sb.AppendLine()
                            sb.AppendLine()
                            sb.Append("Для того, чтобы обновить базу данных необходимо подключиться под пользователем с правами ""superuser"",")
                            sb.Append(" либо пользователем с правами владельца на таблицы, представления и последовательности")
                            sb.AppendFormat(" базы данных ""{0}""", dbname)
                            Alert.Warning(troller, sb.ToString())
                            Return False
                        End If
                    End If

                    Return UpdateDB(troller)

                End If
            End If
            Return False
        End Function


        ''' <summary>
        ''' Builds the prompt for more than one entry. The parameter is that count, and
        ''' StringUtils.GetWordEnding chooses one of three noun endings by the count.
        ''' </summary>
        Private Shared Function GetMultipleConnectionsUpdateText(ByVal troller As Integer) As String
            Dim sb As New StringBuilder
            sb.AppendLine("Версия базы данных требует обновления.")
            sb.AppendLine()
            sb.AppendFormat("К вашей базе подключено {0} пользовател{1}, ", troller, StringUtils.GetWordEnding(troller, "ь", "я", "ей"))
            sb.Append("что может спровоцировать возникновение ошибок при обновлении.")
            sb.AppendLine()
            sb.AppendLine()
            sb.Append("Вы уверены, что хотите обновить базу данных?")
            Return sb.ToString()
        End Function


        ''' <summary>
        ''' Builds a text like GetMultipleConnectionsUpdateText's but recommends closing the other
        ''' connections. It asks with no owner window (Nothing) and returns the user's Yes/No
        ''' answer.
        ''' </summary>
        Private Shared Function CheckShouldUpdateWithMultipleConnections(ByVal troller As Integer) As Boolean
            Dim wordEnding As String = StringUtils.GetWordEnding(troller, "ь", "я", "ей")
            Dim sb As New StringBuilder()

            sb.AppendFormat("К вашей базе данных подключено {0} пользовател{1}, ", troller, wordEnding)
            sb.Append("для обновления без ошибок, рекомендуется закрыть все подключения к базе кроме текущего.")
            sb.AppendLine()
            sb.AppendLine()
            sb.AppendLine("Вы уверены что хотите продолжить обновление базы с учетом возможных ошибок?")

            Return Alert.YesNo(Nothing, sb.ToString())
        End Function


        ''' <summary>
        ''' Shows the update wizard modally and judges success only by re-reading the status
        ''' afterwards, not by the dialog result. The dialog gets a taskbar button only when its
        ''' owner is a LoginForm3, and user names are reloaded only when the status reads Ok.
        ''' </summary>
        Private Shared Function UpdateDB(ByVal ueInfoText As IWin32Window) As Boolean
            Dim dialog As DbUpdateWizardForm = New DbUpdateWizardForm
            dialog.ShowInTaskbar = (TypeOf ueInfoText Is LoginForm3)
            dialog.ShowDialog(ueInfoText)

            If (WorkspaceState.GetStatusDB(True) = StatusDB.Ok) Then
                Launcher.LoadUserNames()
            End If
            Return WorkspaceState.GetStatusDB(True) = StatusDB.Ok
        End Function

        ''' <summary>
        ''' Keeps the current database path and file-store root before resetting, so either a
        ''' ConnectionError status after the reset or an exception puts both back. The question
        ''' wording depends on whether the default database file exists, but both answers lead to
        ''' the same steps.
        ''' </summary>
        Public Sub DoResetDefault()
            Dim messageResetDB As String
            If IO.File.Exists(Settings.Instance.ADefaultDBPath) Then
                messageResetDB = "Сбросить параметры в значения по умолчанию?"
            Else
                messageResetDB = "База данных не обнаружена в пути по умолчанию." & vbNewLine & "Вы уверены, что хотите изменить настройки?"
            End If
            If Alert.YesNo(AdminState.AdminForm, messageResetDB) Then
                Dim CurrentPath As String = Settings.Instance.ADBPath
                Dim CurrentPathFM As String = Settings.Instance.AFMRoot
                Try
                    ' Closed before the paths change; on rollback SetDB closes the connection
                    ' again before it restores the old path.
                    CloseDatabaseConnection()
                    Settings.Instance.ResetDefault()
                    Settings.Instance.RestoreMachineSettings()
                    If WorkspaceState.GetStatusDB(True) = StatusDB.ConnectionError Then
                        Alert.Warning(AdminState.AdminForm, (String.Format("Не удалось открыть базу данных '{0}'", Path.GetFileName(Settings.Instance.ADBPath))))
                        Settings.Instance.SetFMRoot(CurrentPathFM)
                        ' The file-store root is restored before the database path, and SetDB then
                        ' re-applies machine settings for both.
                        SetDB(CurrentPath)
                    End If
                Catch ex As Exception
                    Settings.Instance.SetFMRoot(CurrentPathFM)
                    SetDB(CurrentPath)
                    Alert.ShowErrorBox(ex)
                End Try
                ' Logging and refresh run whether the reset succeeded, was rolled back or threw.
                PrintInfoInLog()
                DoRefresh()
            End If
        End Sub

        ''' <summary>
        ''' The restore itself runs inside the wizard; this method only confirms the result and
        ''' redraws on OK.
        ''' </summary>
        Public Sub DoRestoreBackupDB()
            Dim EEfrsbSetting As New FormRestoreDataWizard
            If (EEfrsbSetting.ShowDialog() = DialogResult.OK) Then
                Alert.Info(AdminState.AdminForm, "Восстановление базы данных из резервной копии успешно проведено.")
                DoRefresh()
            End If
        End Sub


        ''' <summary>
        ''' Needs Settings.ExistsDB to be True first. The dialog is owned by the admin form, and the
        ''' local database path is reset only on OK.
        ''' </summary>
        Public Sub DoResetMasterDB()


            If Not Settings.Instance.ExistsDB() Then
                Alert.Warning(AdminState.AdminForm, "Нет связи с основной базой")
                Return
            End If

            Dim dialog As New OfflineChangesDialog(AdminState.AdminForm)
            If (dialog.ShowDialog() = DialogResult.OK) Then
                Settings.Instance.ResetLocalDBPath()
                DoRefresh()
            End If
        End Sub

        ''' <summary>
        ''' Hands control from the admin window to the login window. The order matters: LoginForm3
        ''' is shown and made the application context's main form, and ExitAppOnClose is cleared,
        ''' before the admin form is closed. If PrepareDatabase fails, the connection stays closed
        ''' and the admin form stays open.
        ''' </summary>
        Private Sub RunAMA()
            CloseDatabaseConnection()
            If Launcher.PrepareDatabase() Then
                Dim eEfrsbSetting As New LoginForm3
                eEfrsbSetting.Show()
                GAppContext.Instance.MainForm = eEfrsbSetting
                AdminState.ExitAppOnClose = False
                AdminState.AdminForm.Close()
            End If
        End Sub

        Public Sub DoCompactDB()
            ' Compaction handles MSAccess only; any other connection type gets a warning and
            ' nothing changes.
            If DB.GConnectionType <> DBConnectionType.MSAccess Then
                Alert.Warning(AdminState.AdminForm, "Помощник арбитражного управляющего поддерживает только сжатие баз данных MS Access, для сжатия других баз данных обратитесь к системному администратору.")
                Return
            End If

            Dim fileInfo As FileInfo
            fileInfo = New FileInfo(Settings.Instance.AConnectedDBPath)
            ' Size is shown in megabytes with one decimal. For example, 52,428,800 bytes gives
            ' 50.0.
            Dim sizeFileText As String = (fileInfo.Length / 1024 / 1024).ToString("0.0")

            If Alert.OkCancel(AdminState.AdminForm, "Сейчас будет произведено сжатие базы данных." & vbNewLine & "Если вы используете сетевую копию базы данных, убедитесь, что все пользователи закрыли программу." & vbNewLine & "Перед сжатием базы данных рекомендуется создать ее резервную копию." & vbNewLine & vbNewLine & "Размер базы данных " & sizeFileText & "М." & vbNewLine & "Предполагаемое уменьшение размера: " & LegacyBO.GetReclaimedSpaceAmount().ToString("0.0") & "М." & vbNewLine & vbNewLine & "Нажмите OK чтобы сжать базу данных.") Then

                Dim bridge As New MaintenanceBridge

                ' The manager handed to maintenance is the current workspace manager when its id
                ' is set, otherwise the last manager stored in settings.
                Dim lastMngr As Nullable(Of Guid)

                If WorkspaceState.CurrentManagerId <> Guid.Empty Then
                    lastMngr = WorkspaceState.CurrentManagerId
                End If

                If Not lastMngr.HasValue Then
                    lastMngr = Settings.Instance.ALastManager
                End If

                Dim mc As New MaintenanceController(bridge, lastMngr)
                mc.StartDbCompactUtil()

                ' Runs only after the user pressed OK and the compaction utility was started; the
                ' connection is then reopened from the settings configuration.
                OpenDatabaseConnectionBySettingsConfig(False)
            End If
        End Sub

        ''' <summary>
        ''' Lists each entry of the active user list as key and value split by a tab, and sums the
        ''' values. For example, entries with 2 and 1 give a total of 3. A value not convertible to
        ''' Integer throws, and DoCommand then reports it.
        ''' </summary>
        Public Sub DoUserListDB()
            Dim count As Integer = 0
            Dim sb As New StringBuilder
            sb.Append("Компьютер" & vbTab & "Подключений").Append(vbNewLine).Append(vbNewLine)
            Dim entry As DictionaryEntry
            For Each entry In LegacyBO.GetActiveUserList()
                sb.AppendFormat("{0}" & vbTab & "{1}", entry.Key, entry.Value).Append(vbNewLine)
                count += CType(entry.Value, Integer)
            Next
            sb.Append(vbNewLine).AppendFormat("Итого активных подключений: {0}", count)
            Alert.Info(AdminState.AdminForm, sb.ToString())
        End Sub

        ''' <summary>
        ''' Lets the user pick a database for the given owner form. The owner's DialogResult becomes
        ''' OK only when the license manager finds the manager on the server; setting it closes that
        ''' owner if it is shown modally. Logging and refresh follow either outcome, but nothing
        ''' happens on Cancel.
        ''' </summary>
        Public Sub DialogChooseDBAfterActivation(ByVal eEfrsbSetting As Form)
            Dim dialog As New DbSettingsForm
            If dialog.ShowDialog(eEfrsbSetting) = DialogResult.OK Then
                If Not Global.CreditorClaims.LicenseManager.ManagerExistsOnServer() Then
                    Alert.Warning(eEfrsbSetting, "База данных не подходит для текущей лицензии")
                Else
                    Alert.Info(eEfrsbSetting, "База данных успешно установлена")
                    eEfrsbSetting.DialogResult = DialogResult.OK
                End If
                PrintInfoInLog()
                DoRefresh()
            End If
        End Sub

        ''' <summary>
        ''' Only *.mdb files are offered, starting in the current database folder when it exists.
        ''' The old path is kept so that a ConnectionError status or an exception switches back to
        ''' it. On success SetFM also runs, so the file-store setting changes together with the
        ''' database.
        ''' </summary>
        Public Sub DialogDBFile()
            Dim openFileDlgLoc As New OpenFileDialog
            openFileDlgLoc.Filter = "База данных (*.mdb)|*.mdb"
            If Directory.Exists(Path.GetDirectoryName(Settings.Instance.ADBPath)) Then
                openFileDlgLoc.InitialDirectory = Path.GetDirectoryName(Settings.Instance.ADBPath)
            End If

            Dim CurrentPath As String
            If openFileDlgLoc.ShowDialog() = DialogResult.OK Then
                CurrentPath = Settings.Instance.ADBPath
                Try
                    SetDB(openFileDlgLoc.FileName)
                    If WorkspaceState.GetStatusDB(True) = StatusDB.ConnectionError Then
                        Alert.Warning(AdminState.AdminForm, String.Format("Не удалось открыть базу данных '{0}'", Path.GetFileName(openFileDlgLoc.FileName)))
                        SetDB(CurrentPath)
                    Else
                        SetFM(String.Empty)
                    End If
                Catch ex As Exception
                    SetDB(CurrentPath)
                    Alert.ShowErrorBox(ex)
                End Try
                PrintInfoInLog()
                DoRefresh()
            End If
        End Sub

        ''' <summary>
        ''' Once a folder is chosen, a two-button notice says the files must be copied by hand. The
        ''' first button also opens the current store before switching, and the second only
        ''' switches. Closing the notice any other way returns without logging or refresh.
        ''' </summary>
        Public Sub DialogFMFolder()
            Dim FolderDlgLoc As New FolderBrowserDialog
            If Directory.Exists(Settings.Instance.AFMRoot) Then
                FolderDlgLoc.SelectedPath = Settings.Instance.AFMRoot
            End If

            If FolderDlgLoc.ShowDialog() = DialogResult.OK Then

                Try
                    Dim Message As String = "Путь будет изменен, вам необходимо скопировать файлы в новое файловое хранилище вручную." & vbNewLine & "Адрес текущего файлового хранилища " & Settings.Instance.AFMRoot
                    Dim CustomDialog As New FormCustomDialog("Помощник арбитражного управляющего", Message, _
                                       "Открыть текущую папку", "ОК", SystemIcons.Information, 530, 0, False, True)

                    CustomDialog.ShowDialog()
                    Select Case CustomDialog.CustomDialogResult
                        Case FormCustomDialog.CustomDialogResults.FirstButton
                            ' Opened before SetFM, so the folder shown is still the old store.
                            Diagnostics.Process.Start(Settings.Instance.AFMRoot)
                            SetFM(FolderDlgLoc.SelectedPath)
                        Case FormCustomDialog.CustomDialogResults.SecondButton
                            SetFM(FolderDlgLoc.SelectedPath)
                        Case Else
                            Return
                    End Select
                Catch ex As Exception
                    Alert.ShowErrorBox(ex)
                End Try
                PrintInfoInLog()
                DoRefresh()
            End If
        End Sub

        ''' <summary>
        ''' Shared, and also called from MoveData's worker thread. It closes the connection before
        ''' storing the new path, then re-applies machine settings.
        ''' </summary>
        Friend Shared Sub SetDB(ByVal Value As String)
            CloseDatabaseConnection()
            Settings.Instance.SetDBPath(Value)
            Settings.Instance.RestoreMachineSettings()
        End Sub

        ''' <summary>
        ''' Unlike SetDB, it leaves the database connection open.
        ''' </summary>
        Friend Shared Sub SetFM(ByVal Value As String)
            Settings.Instance.SetFMRoot(Value)
            Settings.Instance.RestoreMachineSettings()
        End Sub

        ''' <summary>
        ''' Machine settings are re-applied and the form redrawn whatever result the dialog returns.
        ''' </summary>
        Public Sub RunWizardDB()
            Dim eEfrsbSetting As New DbSettingsForm
            eEfrsbSetting.ShowDialog(AdminState.AdminForm)
            Settings.Instance.RestoreMachineSettings()
            DoRefresh()

        End Sub

        Public Sub RunManagerKeys()
            ' The license form is created, shown modally with the admin form as owner, and
            ' released in one statement; the redraw follows any result.
            Call New CreditorClaims.LicenceManagerForm().ShowDialog(AdminState.AdminForm)
            DoRefresh()
        End Sub

        ''' <summary>
        ''' Opens AuthorizationForm with KeyChoice.Skip and no further arguments; the refresh
        ''' follows regardless of the result.
        ''' </summary>
        Public Sub RunFillDataDordadorRu()
            Dim eEfrsbSetting As New AuthorizationForm(KeyChoice.Skip, String.Empty, Nothing)
            eEfrsbSetting.ShowDialog(AdminState.AdminForm)
            DoRefresh()
        End Sub

        ''' <summary>
        ''' Flips the flag on each call, so two calls bring it back to its first value.
        ''' </summary>
        Public Sub DoMoreUserDB()
            AdminState.IsMoreUserDB = Not AdminState.IsMoreUserDB
            DoRefresh()
        End Sub

        ''' <summary>
        ''' Opens a fixed web address through the shell, normally in the default browser.
        ''' </summary>
        Public Sub DoServiceCenter()
            Diagnostics.Process.Start("https://vendor-portal.example")
        End Sub

        Public Sub DoServiceUpdate()
            Diagnostics.Process.Start("https://vendor-portal.example/load/ama/")
        End Sub


        ''' <summary>
        ''' Builds a mailto link from the support address in settings with a fixed subject. Failures
        ''' are logged here and never reach the user, because they are caught before DoCommand's
        ''' error box.
        ''' </summary>
        Public Sub DoMailToSupport()
            Try
                WinAPIWrapper.ShellExecute("mailto:" & Settings.Instance.SupportEmail & "?subject=[Помощник арбитражного управляющего]")
            Catch ex As Exception
                log.Error("Error", ex)
            End Try
        End Sub


        Public Sub DoOpenFormDbSettings()
            Dim settsFrm As New DbSettingsForm
            If settsFrm.ShowDialog(AdminState.AdminForm) = DialogResult.OK Then
                DoRefresh()
            End If
        End Sub

        ''' <summary>
        ''' Returns the first manifest resource of this assembly whose name ends with the given
        ''' suffix, or an empty string when none does. MyBase.GetType() still gives the runtime
        ''' type, so the assembly searched is the one that holds the actual controller class.
        ''' </summary>
        Private Function GetFullResourceName(ByVal cal_group_title As String) As String
            Dim ArrayListLoc As String() = MyBase.GetType().Assembly.GetManifestResourceNames()
            Dim Item As String
            For Each Item In ArrayListLoc
                If Item.EndsWith(cal_group_title) Then
                    Return Item
                End If
            Next

            Return String.Empty
        End Function

        ''' <summary>
        ''' Repaints the admin form; handlers call it last so the form shows the state they just
        ''' changed.
        ''' </summary>
        Public Sub DoRefresh()
            AdminState.AdminForm.Refresh()
        End Sub

        ''' <summary>
        ''' Asks for confirmation only when the default database folder already exists. StartMove
        ''' returns right after starting the worker thread, so the modal progress form is on screen
        ''' while copying runs.
        ''' </summary>
        Public Sub DoMoveData()
            If Directory.Exists(Path.GetDirectoryName(Settings.Instance.ADefaultDBPath)) Then
                If Not Alert.YesNo(AdminState.AdminForm, "Внимание! Каталог уже существует и возможно " & _
                "содержит важные файлы!" & vbNewLine & "Продолжить перенос базы данных и документов?") Then
                    Exit Sub
                End If
            End If
            Dim sysProcess As New MoveData
            sysProcess.StartMove()
            ' The progress form opens only while the move is still in StartProcess. Otherwise only the
            ' refresh follows.
            If sysProcess.ProcArgs.State = Sys.State.StartProcess Then
                Dim formProgress As New FormProgress("Перенос данных", sysProcess)
                formProgress.ShowDialog()
                formProgress.Dispose()
            End If
            DoRefresh()
        End Sub

        ''' <summary>
        ''' Writes six lines after a settings change. For the database and file store it logs
        ''' AConnectedDBPath and AConnectedFMRoot, not ADBPath and AFMRoot.
        ''' </summary>
        Private Sub PrintInfoInLog()
            log.InfoFormat("DBadmin save settings")
            log.InfoFormat("DB: {0}", Settings.Instance.AConnectedDBPath)
            log.InfoFormat("ReplicaDB: {0}", Settings.Instance.AReplicaDBPath)
            log.InfoFormat("XsltTemplate: {0}", Settings.Instance.AXsltTemplateRoot)
            log.InfoFormat("FM: {0}", Settings.Instance.AConnectedFMRoot)
            log.InfoFormat("TempFolder: {0}", Settings.Instance.TempFolder)
        End Sub

        ''' <summary>
        ''' Outside enterprise mode, a manager id is taken from the workspace or else from settings,
        ''' and dropped when ManagerBO finds no row for it; in enterprise mode none is passed. The
        ''' start form's answer decides between starting maintenance now, postponing it to a chosen
        ''' date, or setting IgnoreMaintenanceCheck when dismissed on or after the due date.
        ''' </summary>
        Public Sub DoOpenMaintenanceForm()
            Dim lastMngr As Nullable(Of Guid)

            If Not Common.Common.g_IsEnterprise Then
                If WorkspaceState.CurrentManagerId <> Guid.Empty Then
                    lastMngr = WorkspaceState.CurrentManagerId
                End If

                If Not lastMngr.HasValue Then
                    lastMngr = Settings.Instance.ALastManager

                    ' The stored id is checked against the manager table; zero rows clears it, so
                    ' the start form opens with no manager.
                    If ManagerBO.GetById(lastMngr.Value).Manager.Count = 0 Then
                        'по какой либо причине данные не найдены
                        lastMngr = Nothing
                    End If
                End If
            End If

            Dim bridge As New MaintenanceBridge
            Dim frm As New Global.GARTARO.Data.CS.Maintenance.Forms.FormMaintenanceStart(bridge, lastMngr)
            ' The view is used as owner only if it is a Form. Otherwise popup is Nothing, so the
            ' dialog has no owner and the maintenance settings get a Nothing ParentForm.
            Dim popup As Form = TryCast(View, Form)
            Dim startMaintanence As Boolean = False
            Dim ms As MaintenanceSettings = Nothing

            ' Using disposes the start form once its results have been copied into ms and into
            ' settings.
            Using frm
                If frm.ShowDialog(popup) = System.Windows.Forms.DialogResult.OK Then
                    ms = frm.Settings
                    ms.ParentForm = popup

                    If Not frm.RemindMaintenanceLater Then
                        startMaintanence = True
                    Else
                        'напомнить позже
                        ' Обновление запустится по истечении периода напоминания, или в момент следующей авторизации.
                        Settings.Instance.NextMaintenanceRunDate = frm.RemindLaterDate.Value
                        Settings.Instance.IgnoreMaintenanceCheck = False
                    End If
                Else
                    ' Dismissing sets the flag only when the due date has been reached. For
                    ' example, a due date of today or earlier sets it, while a future due date
                    ' leaves it as it was.
                    If Settings.Instance.NextMaintenanceRunDate <= Date.Now.Date Then
                        'не напоминать до следующей авторизации
                        Settings.Instance.IgnoreMaintenanceCheck = True
                    End If
                End If
            End Using

            If startMaintanence Then
                Dim mc As New MaintenanceController(bridge, lastMngr)

                ' A statistics event with empty strings is sent just before maintenance starts,
                ' and only on this path.
                Global.Interop.Datamart.DMStatisticSender.Instance.SendStatistic("", "", "", Global.Interop.Datamart.DMStatisticSections.MaintenanceStart)

                mc.StartMaintenance(ms)
            End If
        End Sub

        ''' <summary>
        ''' Uses the shared connection to recompute the next run date that
        ''' ShowMaintenanceFormByMaintenanceDate compares against.
        ''' </summary>
        Public Sub RecalculateMaintenanceDate()
            Dim bo As New MaintenanceBO(DB.g_Connection)
            bo.RecalculateNextMaintenanceDate()
        End Sub

        ''' <summary>
        ''' Compared with today's date at midnight, so a due date of today with no time part opens
        ''' the form.
        ''' </summary>
        Public Sub ShowMaintenanceFormByMaintenanceDate()
            If (Settings.Instance.NextMaintenanceRunDate <= Date.Now.Date) Then
                DoOpenMaintenanceForm()
            End If
        End Sub

#End Region

#Region "Inner Classes"

        'MoveData
        Public Class MoveData : Inherits ThreadProc
            Private log As ILog = LogManager.GetLogger(GetType(MoveData))
            Private dirDB As String
            Private dirFM As String
            Private dirTemplate As String
            ''' <summary>
            ''' Read from Settings once, when the MoveData object is constructed, and used as the
            ''' target file for the database copy.
            ''' </summary>
            Private m_defaultDB As String = Settings.Instance.ADefaultDBPath
            ''' <summary>
            ''' Documents and templates are copied into the folder of the default database file, the
            ''' same folder as the database.
            ''' </summary>
            Private m_defaultFM As String = Path.GetDirectoryName(m_defaultDB)
            ''' <summary>
            ''' Sources are moved only when their path contains this text. IndexOf(String) makes
            ''' this a case-sensitive, culture-sensitive substring test.
            ''' </summary>
            Private Const txtPrFiles As String = "Program Files"

            ''' <summary>
            ''' State is set to StartProcess before the worker thread starts, so the caller sees StartProcess
            ''' when this returns and opens the progress form.
            ''' </summary>
            Public Sub StartMove()
                Dim procThread As New Thread(AddressOf StartMoveThread)
                ProcArgs.State = Sys.State.StartProcess
                ' Count 100 matches the Position values the worker sets, which step from 10 to
                ' 100.
                ProcArgs.Count = 100
                procThread.Start()
            End Sub

            ''' <summary>
            ''' Runs on the worker thread. It checks free space, closes the connection, copies the
            ''' database, the document folders and the templates that lie under the Program Files
            ''' text, then points settings back at the defaults for the parts it moved. Position
            ''' steps through 10, 30, 50, 90 and 100 as stages begin, and skipped stages leave it
            ''' where it was.
            ''' </summary>
            Public Sub StartMoveThread()
                Try
                    ProcArgs.CanCanceled = False
                    Dim IsMoveDB As Boolean = False
                    Dim IsMoveFM As Boolean = False
                    ' Source paths are read here, before GetSize, which relies on these fields
                    ' being set.
                    dirDB = Settings.Instance.ADBPath
                    dirFM = Settings.Instance.AConnectedFMRoot
                    dirTemplate = Settings.Instance.UserTemplateFolder(False)
                    'позиция 10
                    ProcArgs.Message = "Подготовка к переносу данных"
                    ProcArgs.Position = 10
                    ' Получим размер базы данных для копирования
                    Dim sizeS As Long = GetSize()
                    ' Compares the padded size with GetFreeSpace for the root of the default
                    ' database path. The warning rounds to whole megabytes, so 110,100,480 bytes
                    ' shows as 105.
                    If sizeS > GetFreeSpace(Path.GetPathRoot(m_defaultDB)) Then
                        Dim sizeMb As Integer = CInt(sizeS / (1024 * 1024))
                        Alert.Warning(Nothing, String.Format("Извините, но свободное место на диске отсутствует." & vbNewLine & _
                        "Для переноса данных необходимо {0}Мб, освободите место на диске {1}.", sizeMb.ToString, Path.GetPathRoot(m_defaultDB)))
                        ProcArgs.State = Sys.State.CancelProcess
                        Return
                    End If

                    ' The connection is closed only after the space check passes, and before any
                    ' file is copied.
                    CloseDatabaseConnection()
                    'Сохраним папку по-умлочанию
                    Dim pathDefFolderDb As String = Path.GetDirectoryName(m_defaultDB)
                    ' Если такая папка отсутствует то создадим
                    If Not Directory.Exists(pathDefFolderDb) Then
                        Directory.CreateDirectory(pathDefFolderDb)
                    End If

                    ' The database file is copied, overwriting any existing target, only when its
                    ' path contains Program Files and the file exists; the source file stays in
                    ' place.
                    If dirDB.IndexOf(txtPrFiles) <> -1 AndAlso File.Exists(dirDB) Then
                        'позиция 30
                        ProcArgs.Message = "Переносим базу данных"
                        ProcArgs.Position = 30
                        ProcArgs.CanCanceled = False

                        log.InfoFormat("Переносим базу данных в {0}", m_defaultDB)
                        File.Copy(dirDB, m_defaultDB, True)
                        'сохраняем, т.к. перемещение БД произошло успешно
                        IsMoveDB = True
                    End If

                    If dirFM.IndexOf(txtPrFiles) <> -1 Then
                        'позиция 50
                        ProcArgs.Message = "Переносим документы"
                        ProcArgs.Position = 50
                        ProcArgs.CanCanceled = False
                        ' Only subfolders whose names contain Документ are copied, each into the
                        ' default folder by CopyFiles. IsMoveFM becomes True even when no folder
                        ' matches.
                        Dim Directories() As String = Directory.GetDirectories(dirFM, "*Документ*")
                        For Each Item As String In Directories
                            log.InfoFormat("Переносим документы {0}", Item)
                            ProcArgs.Message = String.Format("Переносим документы: {0}", Item)
                            CopyFiles(Item, m_defaultFM)
                        Next
                        'сохраняем, т.к. перемещение документов произошло успешно
                        IsMoveFM = True
                    End If

                    ' Templates are copied, but afterwards no setting changes for them.
                    If dirTemplate.IndexOf(txtPrFiles) <> -1 AndAlso Directory.Exists(dirTemplate) Then
                        'позиция 90
                        ProcArgs.Message = "Переносим шаблоны документов"
                        ProcArgs.Position = 90
                        ProcArgs.CanCanceled = False
                        log.InfoFormat("Переносим шаблоны документов")
                        CopyFiles(dirTemplate, m_defaultFM)
                    End If

                    If IsMoveDB Then
                        'очищаем путь к БД, программа после перезапуска определит
                        ' что она уже находится в папке по умолчанию
                        AdminController.SetDB(String.Empty)
                    End If
                    If IsMoveFM Then
                        'очищаем путь к документам, программа после перезапуска определит
                        ' что они уже находится в папке по умолчанию
                        AdminController.SetFM(String.Empty)
                    End If
                    ' позиция 100
                    ProcArgs.Position = 100
                    ProcArgs.CanCanceled = False
                    ' A successful move and the lack-of-space exit both end in CancelProcess. Only
                    ' an exception yields ErrorProcess.
                    ProcArgs.State = Sys.State.CancelProcess

                Catch ex As Exception
                    ' Settings change only after all copying finishes, so an exception during a
                    ' copy leaves the configured paths pointing at the old locations.
                    log.Error(ex)
                    Alert.ShowErrorBox(ex)

                    Alert.Warning(Nothing, String.Format("Не удалось автоматически перенести данные." & vbNewLine & "Перенесите данные вручную из папки {0}," & vbNewLine & _
                    "а затем настройте в программе настроек пути до перемещенных данных.", Path.GetDirectoryName(Settings.Instance.ADBPath)))
                    ProcArgs.State = Sys.State.ErrorProcess
                End Try
            End Sub

            ''' <summary>
            ''' Does nothing; the worker keeps CanCanceled False at every stage.
            ''' </summary>
            Public Overrides Sub Cancel(ByVal eEfrsbSetting As Form)
            End Sub

            ''' <summary>
            ''' Sums the same sources StartMoveThread copies, under the same conditions, then adds
            ''' 10 percent. For example, 100,000,000 bytes becomes 110,000,000.
            ''' </summary>
            Private Function GetSize() As Long
                Dim sizeD As Long = 0L
                If dirDB.IndexOf(txtPrFiles) <> -1 AndAlso File.Exists(dirDB) Then
                    sizeD += New FileInfo(dirDB).Length
                End If
                If dirFM.IndexOf(txtPrFiles) <> -1 Then
                    For Each Item As String In Directory.GetDirectories(dirFM, "*Документ*")
                        For Each file As String In Directory.GetFiles(Item, "*", SearchOption.AllDirectories)
                            sizeD += New FileInfo(file).Length
                        Next
                    Next
                End If
                If dirTemplate.IndexOf(txtPrFiles) <> -1 AndAlso Directory.Exists(dirTemplate) Then
                    For Each file As String In Directory.GetFiles(dirTemplate, "*", SearchOption.AllDirectories)
                        sizeD += New FileInfo(file).Length
                    Next
                End If
                Return CLng(sizeD * 1.1)
            End Function

        End Class

#End Region

    End Class

End Namespace
