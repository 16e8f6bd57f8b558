' Command handlers of the main controller that open dialogs, run imports and exports, load the
' current manager's profile, and move the workspace between the main database and an offline copy.
' They share state through AMAState and CreditorClaims.WorkspaceState, and many of them end with
' DoCommand("Refresh") so the whole view reloads. Offline work runs in order:
' CreateOfflineDatabase stops background exchange and sets a local database path. Then
' ReturnToMainDatabase (reached through StartSynchronization) or SyncOfflineDatabase resets that
' path, restores the master access state, lowers the replica counter and reloads the exchange
' settings. Report helpers come in pairs: a synchronous builder and an Async wrapper that runs it
' through Task.Run.
Imports OBVEVO.Interop
Imports OBVEVO.Data
Imports OBVEVO.Common
Imports OBVEVO.UIBase
Imports GALRIRIX.Economic.Subjects
Imports OBVEVO.Data.BO
Imports System.Text
Imports log4net
Imports System.IO
Imports Interop.Datamart
Imports System.Data.OleDb
Imports GARTARO.UserPermission
Imports GARTARO.Common.CS

Namespace ManagerProcedureForms

Partial Public Class MainController
    Inherits AMABaseController

    ''' <summary>
    ''' In the ProPlus edition the user must be allowed AppCommands.CommonEmployer.Create in the
    ''' current project group, while other editions skip the check. The usage statistic is sent
    ''' before the parameter dialog, so it is recorded even when the user cancels.
    ''' </summary>
    Public Sub ImportAccountTransactions()
        ' Вызов заставки на импорт из АБС
        If Common.g_IsProPlus AndAlso
           Not PermissionChecker.IsOperationAvailable(CreditorClaims.WorkspaceState.CurrentUser, AMAState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
            Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel())
            Return
        End If
        Me.DoSendStatisticToDatamart(DMStatisticSections.DMS_CommonEmployerList, Nothing)
        Dim zImportParamForm As New AccountTransactionImportForm(AMAState.ManProcId)
        If zImportParamForm.ShowDialog() = System.Windows.Forms.DialogResult.OK Then

            AMAState.MainForm.Cursor = Cursors.WaitCursor
            ' Declared outside Try so the log can be shown afterwards. If the constructor or
            ' Import throws, Finally restores the cursor and the exception leaves the method
            ' before the log viewer and the refresh.
            Dim atr As AccountTransactionImporter1C
            Try
                atr = New AccountTransactionImporter1C(AMAState.ManProcId, AMAState.DebtorID)
                atr.Import(AMAState.MainForm,
                           zImportParamForm.DateStart,
                           zImportParamForm.DateEnd,
                           zImportParamForm.Account1CId,
                           zImportParamForm.AccountAMAId,
                           zImportParamForm.AccountBankId)
            Finally
                AMAState.MainForm.Cursor = Cursors.Default
            End Try

            ' Shows the log file the importer wrote during Import, then refreshes the whole view.
            Dim fv As New FormViewLog("Импорт расходов/доходов из 1С.Предприятие", atr.LogFileName, True)
            fv.ShowDialog(AMAState.MainForm)

            'Обновляем всё
            Me.DoCommand("Refresh")
        End If
    End Sub


    ''' <summary>
    ''' Uses the same permission gate and statistic section as the transaction import. Unlike the
    ''' other two imports, the importer is built without the procedure id.
    ''' </summary>
    Public Sub ImportContactsFrom1C()
        'Импорт справочника контакторов из АБС
        If Common.g_IsProPlus AndAlso
           Not PermissionChecker.IsOperationAvailable(CreditorClaims.WorkspaceState.CurrentUser, AMAState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
            Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel())
            Return
        End If
        Me.DoSendStatisticToDatamart(DMStatisticSections.DMS_CommonEmployerList, Nothing)
        Dim ci1c As New ContactImportFrom1C
        ci1c.Import(AMAState.View)

        Dim fv As New FormViewLog("Импорт справочника контрагентов из 1С.Предприятие", ci1c.LogFileName, True)
        fv.ShowDialog(AMAState.View)

        'Обновляем всё
        Me.DoCommand("Refresh")

    End Sub

    Public Sub ImportEstateFrom1C()
        If Common.g_IsProPlus AndAlso
           Not PermissionChecker.IsOperationAvailable(CreditorClaims.WorkspaceState.CurrentUser, AMAState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
            Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel())
            Return
        End If
        Me.DoSendStatisticToDatamart(DMStatisticSections.DMS_CommonEmployerList, Nothing)
        Dim im As New Km_Import_1c(AMAState.View, AMAState.ManProcId)
        im.Import()
        ' The closing line is written only when Import returns normally. An exception skips it,
        ' the log viewer and the refresh.
        im.logReport.WriteLogText("Импорт конкурсной массы завершен.")

        Dim fv As New FormViewLog("Импорт конкурсной массы из 1С.Предприятие", im.logReport.LogFileName, True)
        fv.ShowDialog(AMAState.View)


        'Обновляем всё
        Me.DoCommand("Refresh")
    End Sub

    ''' <summary>
    ''' Reads the manager whose id is in WorkspaceState.CurrentManagerId, using dbConn when one is
    ''' given. With a record, its fields set the incomplete-data flag and the photo, and the id is
    ''' written back from the row. With none, only the default male icon is set and
    ''' ManagerDataIncomplete keeps its earlier value.
    ''' </summary>
    Public Sub LoadCurrentManager(Optional ByVal dbConn As System.Data.IDbConnection = Nothing)
        Dim mds As ManagerDS = BO.ManagerBO.GetById(CreditorClaims.WorkspaceState.CurrentManagerId, dbConn)
        If mds.Manager.Any Then
            ApplyManagerRecord(mds.Manager(0))
            CreditorClaims.WorkspaceState.CurrentManagerId = mds.Manager(0).manager_id
        Else
            LoadDefaultManagerPhoto()
        End If
    End Sub
    Private Sub LoadDefaultManagerPhoto()
        'Иконка пользователя 
        SetManagerPhoto(True)
    End Sub
    ''' <summary>
    ''' Picks the stock icon: True gives user_man.png and False gives user_woman.png.
    ''' </summary>
    Private Sub SetManagerPhoto(ByVal isMale As Boolean)
        If isMale Then
            AMAState.MainForm.ManagerPanel.State.ManagerPhoto = IconList.GetBitmapImage("user_man.png")
        Else
            AMAState.MainForm.ManagerPanel.State.ManagerPhoto = IconList.GetBitmapImage("user_woman.png")
        End If
    End Sub

    Private Sub ApplyManagerRecord(ByVal managerRow As ManagerDS.ManagerRow)

        ' The flag is True when any of these seven columns reads as an empty string. For example,
        ' a record with every field filled except inn is still marked incomplete.
        AMAState.ManagerDataIncomplete = DBCommon.StringDBValue(managerRow, "memberof", DBCommon.DBTypeEnum.String) = String.Empty OrElse
                DBCommon.StringDBValue(managerRow, "a_index", DBCommon.DBTypeEnum.String) = String.Empty OrElse
                DBCommon.StringDBValue(managerRow, "a_city", DBCommon.DBTypeEnum.String) = String.Empty OrElse
                DBCommon.StringDBValue(managerRow, "inn", DBCommon.DBTypeEnum.String) = String.Empty OrElse
                DBCommon.StringDBValue(managerRow, "sro_address", DBCommon.DBTypeEnum.String) = String.Empty OrElse
                DBCommon.StringDBValue(managerRow, "member_no", DBCommon.DBTypeEnum.String) = String.Empty OrElse
                DBCommon.StringDBValue(managerRow, "elrolor_regnum", DBCommon.DBTypeEnum.String) = String.Empty

        ' A stored photo wins. Without one, the sex column chooses the stock icon, with True
        ' meaning the male icon.
        If managerRow.Isfoto_imageNull Then
            SetManagerPhoto(DBCommon.BoolDBValue(managerRow, "sex"))
        Else
            ' Иконка пользователя преобразованная из varbyte image() в image
            AMAState.MainForm.ManagerPanel.State.SetPhoto(managerRow.foto_image)
        End If
    End Sub

    ''' <summary>
    ''' Reloads the manager only when the properties dialog returns OK, so a cancelled edit leaves
    ''' the panel as it was.
    ''' </summary>
    Public Sub ChangeManager()
        Dim addMember As New FormManagerProps(CreditorClaims.WorkspaceState.CurrentManagerId, False)
        If addMember.ShowDialog(AMAState.MainForm) = System.Windows.Forms.DialogResult.OK Then
            LoadCurrentManager(Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Opens the same dialog as ChangeManager but only reports whether it returned OK. The caller
    ''' has to reload the manager itself.
    ''' </summary>
    Public Function ConfirmManagerChange() As Boolean
        Dim addMember As New FormManagerProps(CreditorClaims.WorkspaceState.CurrentManagerId, False)
        If addMember.ShowDialog(AMAState.MainForm) = System.Windows.Forms.DialogResult.OK Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Sub OpenProcedureDialog(ByVal tabName As String, ByVal fieldName As String)
        Dim procedureForm As New ManagerProcedureForm(AMAState.ManProcId, tabName, fieldName)
        procedureForm.ShowDialog(AMAState.MainForm)
    End Sub

    Public Sub OpenProcedureEditor(initialTabName As String)
        Dim debtorForm As New DebtorForm(AMAState.ManProcId, initialTabName)
        debtorForm.ShowDialog(AMAState.MainForm)
    End Sub

    Public Sub OpenDebtorCard()
        Dim card As New DebtorCardsForm(AMAState.DebtorID, AMAState.ProcedureID, AMAState.ManProcId)
        card.ShowDialog(AMAState.MainForm)
    End Sub

    Public Sub OpenSubsidiaryMain()
        Dim bridge As New SubsidiaryBridge
        ' Using disposes the subsidiary form once its modal dialog closes. The form opens on the
        ' ControlPerson tab with the shared connection and the current procedure id.
        Using form As New GARTARO.Subsidiary.Forms.FormSubsidiaryMain(
            DB.g_Connection, AMAState.ManProcId, bridge,
            GARTARO.Subsidiary.Forms.Models.SubsidiaryTabs.ControlPerson)
            form.ShowDialog(AMAState.MainForm)
        End Using
    End Sub


    Public Sub OpenRegistryReport()
        ' Takes the first row for the current ManProcId without checking the count, so at least
        ' one procedure row must exist.
        Dim row As ManagerProcedureDS.ManagerProcedureRow = BO.ManagerProcedureBO.GetByManProcId(AMAState.ManProcId).ManagerProcedure(0)

        Dim reportForm As New RegistryReportForm(AMAState.ManProcId, row.registry_report_data, row.p_shortname, row)
        reportForm.ShowDialog(AMAState.MainForm)
    End Sub

    Public Sub ShowUserPermissions()
        ' ProPlus users need User.ShowAll. A refusal returns before the refresh at the end.
        If Common.g_IsProPlus AndAlso
           Not PermissionChecker.IsOperationAvailable(CreditorClaims.WorkspaceState.CurrentUser, AppCommands.User.ShowAll) Then
            Alert.Warning(AMAState.MainForm, PermissionChecker.NotEnoughAccessLevel())
            Return
        End If
        If Common.g_IsProPlus Or Common.g_IsPro Then
            ' ProPlus passes Guid.Empty and the Pro edition passes the current manager id, along
            ' with the ProPlus flag, to the enterprise user list.
            Dim uperm As Guid = Guid.Empty
            If Not Common.g_IsProPlus Then
                uperm = CreditorClaims.WorkspaceState.CurrentManagerId
            End If
            Using usf = New GARTARO.Data.CS.UserPermission.Forms.FormUserListEnterprise(DB.g_Connection, CreditorClaims.WorkspaceState.CurrentUser, uperm, Common.g_IsProPlus)
                Try
                    ' Role changes made in the dialog send a statistic through
                    ' SendUserRoleStatistic. Finally detaches the handler even if ShowDialog
                    ' throws.
                    AddHandler usf.ChangedUserRoleProjectGroups, AddressOf SendUserRoleStatistic
                    usf.ShowDialog()
                Finally
                    RemoveHandler usf.ChangedUserRoleProjectGroups, AddressOf SendUserRoleStatistic
                End Try
            End Using
        Else
            ' Editions other than Pro and ProPlus get the simple user list.
            Dim userListForm As New UserListForm
            userListForm.ShowDialog(AMAState.MainForm)
        End If
        'Обновляем всё
        Me.DoCommand("Refresh")
    End Sub

    Private Sub SendUserRoleStatistic()
        DoSendStatisticToDatamart(DMStatisticSections.ProjectGroupChangeUserRole, Nothing)
    End Sub

    ''' <summary>
    ''' Switches the workspace to a new offline database. Background exchange is stopped first, and
    ''' failures there are only logged so the switch can still go ahead.
    ''' </summary>
    Public Sub CreateOfflineDatabase()
        Try
            ' Disconnect from server
            BackgroundDataExchange.Instance.CancelDataTransfer()
            BackgroundDataExchange.Instance.DisableAutomaticExchange()
        Catch ex As Exception
            _logger.Error("Произошла ошибка при завершении фонового обмена данных", ex)
        End Try

        Dim localDBFolder As New OfflineModeForm()
        ' Colons from the current time are replaced because Windows folder names cannot contain
        ' them. The folder goes under the user's Personal folder in LORDATEC and is created before
        ' the dialog, so it stays even if the user cancels.
        Dim dirName As String = String.Format("Автономная база {0}", DateTime.Now.ToString().Replace(":", "_"))
        Dim path As String = IO.Path.Combine(IO.Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.Personal), "LORDATEC"), dirName)
        If Not IO.Directory.Exists(path) Then
            IO.Directory.CreateDirectory(path)
        End If

        ' Proposes ama.mdb inside the new folder. The value read back from _workingFolder after OK
        ' is what becomes the local database path.
        localDBFolder._workingFolder = IO.Path.Combine(path, "ama.mdb")

        ' On OK, the local path is set, the master access flags and toolbar are refreshed, and the
        ' replica start is counted. On cancel, the exchange settings are reloaded after the stop
        ' above.
        If localDBFolder.ShowDialog(AMAState.MainForm) = DialogResult.OK Then

            OBVEVO.Data.DB.SetLocalDBPath(localDBFolder._workingFolder)
            RestoreMainDatabaseState()
            DoSendStatisticToDatamart(DMStatisticSections.StartMSAccessReplica, Nothing)
        Else
            BackgroundDataExchange.Instance.LoadUserSettings()
        End If
    End Sub

    ''' <summary>
    ''' Re-checks whether the master database is reachable and refreshes the manager panel's access
    ''' display whether or not that succeeded. Only a failure warns the user.
    ''' </summary>
    Private Function CheckMainDatabaseAccess() As Boolean
        Dim bRes = RefreshMasterDbAccess()
        AMAState.MainForm.ManagerPanel.RefreshAccessDB()
        If bRes = False Then
            Alert.Warning(AMAState.MainForm, "Нет связи с основной базой")
            Return False
        End If
        Return True
    End Function

    Public Sub StartSynchronization()
        ' AndAlso means the confirmation question appears only when the master database is
        ' reachable. The statistic is sent before ReturnToMainDatabase, so it is recorded even if
        ' that method then stops on a version check.
        If CheckMainDatabaseAccess() AndAlso Alert.YesNo(AMAState.MainForm, "Начать процесс синхронизации сейчас?") Then
            DMStatisticSender.Instance.SendStatistic(String.Empty, String.Empty, String.Empty, DMStatisticSections.ReturnFromReplicaDBWithSync)
            ReturnToMainDatabase()
        End If

    End Sub

    ''' <summary>
    ''' Запуск процесса синхронизации базы
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ReturnToMainDatabase()
        'Состояние связи с базой отсутствует
        If IsNothing(CreditorClaims.WorkspaceState.DBMasterVersion.Version) Then
            ' A missing master version is treated as a damaged main database.
            Alert.Warning(AMAState.MainForm, "Основная база повреждена")
            Return
        End If
        'Проверка на версии баз
        If Not CompareDbVersions() Then
            Alert.Warning(AMAState.MainForm, "Версия основной и автономной баз отличаются")
            Return
        End If
        ' ReplicaSyncForm opens only after both checks pass. On OK, the steps run in this order:
        ' the local path is cleared, the master access state is restored, the replica counter is
        ' lowered and the exchange settings are reloaded.
        Dim syncrStart As New ReplicaSyncForm
        If syncrStart.ShowDialog(AMAState.MainForm) = DialogResult.OK Then
            ' Сбрасывам путь к локальной базе
            Settings.Instance.ResetLocalDBPath()
            ' Обновляем состояние на таскбаре
            RestoreMainDatabaseState()
            'Функция измененения числа автономных баз
            UpdateReplicaCounter()
            BackgroundDataExchange.Instance.LoadUserSettings()
        End If
    End Sub


    ''' <summary>
    ''' Keeps the count of offline copies in the first row of ReplicaBase, over DB.g_Connection. An
    ''' empty table gets a new row with a fresh Guid and a count of 0. Otherwise the count is
    ''' lowered by one and never written below 0.
    ''' </summary>
    Private Sub UpdateReplicaCounter()
        Try
            ' Проверяем наличие данных в ReplicaBase
            Dim replicaBaseCommand As New OleDbCommand("Select replica_id, replicaBase_Count From ReplicaBase", DB.g_Connection)
            Dim hasReplicaRow As Boolean
            Dim replicaCountValue As Object = Nothing
            Dim replicaIdValue As Object = Nothing
            ' Only the first row is read, and its replica_id becomes the key of the later UPDATE.
            ' The reader is closed before either command runs on the same connection.
            Using replicBaseReader As OleDbDataReader = replicaBaseCommand.ExecuteReader()
                hasReplicaRow = replicBaseReader.Read()
                If hasReplicaRow Then
                    replicaCountValue = replicBaseReader("replicaBase_Count")
                    replicaIdValue = replicBaseReader("replica_id")
                End If
            End Using

            ' Если ReplicaBase пустая то вставляем нужные данные
            If Not hasReplicaRow Then
                Dim ReplicaInsertCommand As New OleDbCommand("INSERT INTO ReplicaBase (replica_id, replicaBase_Count) VALUES(?, ?)", DB.g_Connection)
                ' OleDb binds ? placeholders by position, so parameters are added in column order
                ' and the empty names play no part.
                ReplicaInsertCommand.Parameters.Add("", OleDbType.Guid).Value = Guid.NewGuid()
                ReplicaInsertCommand.Parameters.Add("", OleDbType.Integer).Value = 0
                ReplicaInsertCommand.ExecuteNonQuery()
            Else
                ' Если ReplicaBase не пустая то обновляем поле replicaBase_Count
                Dim ReplicaUpdCommand As New OleDbCommand("UPDATE ReplicaBase SET replicaBase_Count = ? WHERE replica_id = ?", DB.g_Connection)
                ' For example, a stored count of 3 writes 2, while a count of 1 or 0 gives 0 or
                ' less and writes 0. A DBNull count makes CInt throw, which ends in the
                ' BOException below.
                Dim countLocalDB As Integer = CInt(replicaCountValue) - 1 'Число автономных баз

                'Если число автономных баз не положительное то правим и пишем сразу 0
                If countLocalDB <= 0 Then
                    ReplicaUpdCommand.Parameters.Add("", OleDbType.Integer).Value = 0
                Else
                    ReplicaUpdCommand.Parameters.Add("", OleDbType.Integer).Value = countLocalDB
                End If

                ' Added after the count so it matches the order of the two placeholders in the
                ' UPDATE.
                ReplicaUpdCommand.Parameters.Add("", OleDbType.Guid).Value = CType(replicaIdValue, Guid)
                ReplicaUpdCommand.ExecuteNonQuery()
            End If

        Catch ex As Exception
            ' Any failure, including a read or cast error, is wrapped so callers see one
            ' BOException with the original as its inner exception.
            Throw New BOException("Ошибка при обновлении числа автономных баз", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Unlike ReturnToMainDatabase, a version mismatch does not block the switch. The offline path
    ''' is reset and the end-of-sync statistic is sent first, and only then does a mismatch close
    ''' all windows and reopen the main window instead of restoring state.
    ''' </summary>
    Public Sub SyncOfflineDatabase()
        'Проверям есть ли связь с базой
        If CheckMainDatabaseAccess() Then
            If IsNothing(CreditorClaims.WorkspaceState.DBMasterVersion.Version) Then
                Alert.Warning(AMAState.MainForm, "Основная база повреждена")
                Return
            End If

            Dim syncrStopConnect As New OfflineSyncConfirmDialog(AMAState.MainForm)
            If syncrStopConnect.ShowDialog() = DialogResult.OK Then
                ' Versions are compared before ResetLocalDBPath, and that earlier result decides
                ' the branch below.
                Dim falg As Boolean = CompareDbVersions()
                Settings.Instance.ResetLocalDBPath()
                DMStatisticSender.Instance.SendStatistic(String.Empty, String.Empty, String.Empty, DMStatisticSections.DMS_LocalDB_End_Synchronization)
                If Not falg Then
                    Alert.Warning(AMAState.MainForm, "Версия основной и автономной баз отличаются. Необходимо перезапустить программу.")
                    WindowManager.Instance.CloseWindows()
                    OpenMainWindow()
                    Return
                End If

                ' Same closing order as ReturnToMainDatabase: master access state, then replica
                ' counter, then exchange settings.
                RestoreMainDatabaseState()

                UpdateReplicaCounter()

                BackgroundDataExchange.Instance.LoadUserSettings()
            End If
        End If
    End Sub

    ''' <summary>
    ''' The change flag set by RefreshMasterDbAccess is cleared before the toolbar redraw, so the
    ''' redraw sees no pending change.
    ''' </summary>
    Private Sub RestoreMainDatabaseState()
        RefreshMasterDbAccess()
        AMAState.MasterDbAccessChanged = False
        AMAState.MainForm.RefreshToolbar()
    End Sub

    ''' <summary>
    ''' Stores whether the master database exists and sets MasterDbAccessChanged when that differs
    ''' from the previous value. For example, True followed by False sets the flag to True. SyncLock
    ''' Me keeps this and CompareDbVersions from running at the same time on one controller.
    ''' </summary>
    Public Function RefreshMasterDbAccess() As Boolean
        SyncLock Me
            Dim b = AMAState.IsAccessMasterDB
            AMAState.IsAccessMasterDB = OBVEVO.Common.Settings.Instance.ExistsDB()
            AMAState.MasterDbAccessChanged = b <> AMAState.IsAccessMasterDB
            Return AMAState.IsAccessMasterDB
        End SyncLock
    End Function

    ''' <summary>
    ''' True only when the connected database version equals the master version.
    ''' </summary>
    Public Function CompareDbVersions() As Boolean
        SyncLock Me
            Return CreditorClaims.WorkspaceState.ConnectedDBVersion.Version = CreditorClaims.WorkspaceState.DBMasterVersion.Version
        End SyncLock
    End Function


    Public Sub AddBackupReminder()
        Try
            ' Errors are logged and swallowed, so a failure to show reminders does not stop the
            ' caller.
            BackupReminders.ShowReminders()
        Catch ex As Exception
            _logger.Error("Не удалось добавить или обновить напоминание о том, что требуется сделать бэкап базы данных", ex)
        End Try
    End Sub

    Public Sub AddSupportReminder()
        Try
            ' As with the backup reminder, a failure is only logged.
            SupportReminder.RemindAboutSupport()
        Catch ex As Exception
            _logger.Error("Не удалось добавить или обновить напоминание о том, что требуется продлить тех. поддержку", ex)

        End Try
    End Sub

    Public Sub EditPassport()
        ShowPassportDialog(False)
    End Sub

    Public Sub EditPassportDetails()
        ShowPassportDialog(True)
    End Sub

    ''' <summary>
    ''' Открыть сайт Арбитр (Открыть страницу сайта Арбитр для  просмотра содержания акта)
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub OpenArbitrVerdictPage()
        Dim mpd As ManagerProcedureDS = BO.ManagerProcedureBO.GetByManProcId(AMAState.ManProcId)
        ' Does nothing when the current procedure has no row. Otherwise its verdict_def_id selects
        ' the act page.
        If mpd.ManagerProcedure.Count > 0 Then
            Arbitr.OpenPageOfActOnArbitr(mpd.ManagerProcedure(0).verdict_def_id)
        End If
    End Sub

    Public Sub ShowProcedureSettings()
        Dim frmRules As New CourtDocumentsForm(AMAState.ManProcId, CreditorClaims.WorkspaceState.CurrentManagerId)
        ' The refresh runs however the court documents dialog closes.
        frmRules.ShowDialog()
        'Обновляем всё
        Me.DoCommand("Refresh")
    End Sub


    Public Sub EditPassportSummary()
        Dim editMember As New EnterpriseManagerListForm(False)
        editMember.ShowDialog(AMAState.MainForm)
        LoadCurrentManager(Nothing)

    End Sub

    Public Sub ShowPassportDialog(ByVal openNewManager As Boolean)
        ' openNewManager is passed to the list form: EditPassport passes False and
        ' EditPassportDetails passes True. The manager reload follows however the dialog closed,
        ' as in EditPassportSummary.
        Dim em As New EnterpriseManagerListForm(openNewManager)
        em.ShowDialog(AMAState.MainForm)
        LoadCurrentManager(Nothing)
    End Sub

    ''' <summary>
    ''' Вызов заставки "Профиль пользователя"
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ShowUserProfile2()
        ' ProPlus uses the permission controller's profile view and returns. Other editions edit
        ' the user's properties in UserPropertiesForm.
        If Common.g_IsProPlus Then
            Dim upc As New GARTARO.Data.CS.UserPermission.UserPermissionController(DB.g_Connection)
            upc.ShowUserProfile(CreditorClaims.WorkspaceState.CurrentUser)
            Return

        End If
        Dim frm As New UserPropertiesForm(CreditorClaims.WorkspaceState.CurrentUser.Id, True)
        frm.ShowDialog(AMAState.MainForm)
    End Sub

    Public Sub OpenManagerSettings()
        Dim newWindow As New PropertiesForm()
        ' Only an OK result refreshes the commands and the main form content.
        If newWindow.ShowDialog(AMAState.MainForm) = DialogResult.OK Then
            DoCommand("Refresh")
            AMAState.MainForm.RefreshContent()
        End If
    End Sub

    Public Sub OpenInfoDialog()
        Dim info As New LookupsForm()
        info.ShowDialog(AMAState.MainForm)
    End Sub

    Public Sub ExportContactsToXml()
        Dim home As New ContactExport.Home()
        Dim dialog As System.Windows.Forms.SaveFileDialog
        ' Every contact is loaded and sorted into Person or Organization by its type_id before the
        ' save dialog, so the list is built even when the user cancels. Any type other than Person
        ' becomes an Organization.
        For Each contact As ContactDS.ContactRow In BO.ContactBO.GetAll("", Nothing).Contact
            If contact.type_id = DBCommon.GetGuid(DBCommon.ContactType.Person) Then
                Dim person As New ContactExport.Person(contact)
                home.Contragents.Add(person)
            Else
                Dim organization As New ContactExport.Organization(contact)
                home.Contragents.Add(organization)
            End If
        Next
        dialog = MenuDialogHelpers.CreateExportSaveDialog("Экспорт данных по контрагентам")
        If dialog.ShowDialog() = DialogResult.OK Then
            Try
                ' Finally restores the cursor. The statistic is sent only after the exporter
                ' returns without an exception.
                AMAState.MainForm.Cursor = Cursors.WaitCursor
                Call New ExporterToXMLFile(home, dialog.FileName).[Do]()
                DoSendStatisticToDatamart(DMStatisticSections.ExportContacts, Nothing)
            Finally
                AMAState.MainForm.Cursor = Cursors.Default
            End Try
        End If
    End Sub

    Public Sub ExportProcedureReport()
        'Проверки для пользователя проверяющего право на экспорт
        If Common.g_IsProPlus AndAlso
           Not PermissionChecker.IsOperationAvailable(CreditorClaims.WorkspaceState.CurrentUser, AMAState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
            Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel())
            Return
        End If

        ' A warning license state only shows a message, and the export still goes on. Other states
        ' pass here without any message.
        Dim proccessExport = LicenseManager3.GetProcedureState(AMAState.ManProcId)

        If proccessExport = ValidationState.WarningState Then
            Alert.Warning(AMAState.MainForm, OBVEVO.Common.Settings.Instance.ProcedureWarningOnlyMessage)
        End If

        ' Looks up the procedure by debtor and procedure id rather than by ManProcId. It uses the
        ' first row, does nothing when there is none, and passes the master database version to
        ' the export form as a string.
        Dim mpd = BO.ManagerProcedureBO.GetByDeptorProcId(AMAState.DebtorID, AMAState.ProcedureID)
        If mpd.ManagerProcedure.Count > 0 Then
            Dim fp As New FormExportProcedure(DeptorBO.GetDeptorName(AMAState.DebtorID, Nothing, Nothing), mpd.ManagerProcedure(0).p_shortname, mpd.ManagerProcedure(0).manproc_id, AMAState.DebtorID, mpd.ManagerProcedure(0).manager_id, AMAState.ProcedureID, CreditorClaims.WorkspaceState.DBMasterVersion.Version.ToString())
            fp.ShowDialog()
        End If
    End Sub

    ''' <summary>
    ''' Builds a code from the debtor's name and the first letters of the words of the second argument.
    ''' Example: "12 34" with "конкурсное производство" gives "12_34_(КП)". Both branches give the
    ''' same result for the first part. Quotes are removed at the end, so a word starting with one
    ''' adds no letter.
    ''' </summary>
    Public Function BuildProcedureCode(ByVal debtorName As String, ByVal procedureType As String, ByVal isPhysical As Boolean) As String
        ' Each word adds only its first character, upper-cased with the current culture.
        ' procedureType must contain no empty words: a double space or an empty string gives an
        ' empty item, and First then throws InvalidOperationException.
        Dim zOut As New StringBuilder()

        If isPhysical Then
            For Each bc As String In debtorName.Split(" "c)
                zOut.Append(bc)
                zOut.Append("_")
            Next
        Else
            zOut.Append(debtorName)
            zOut.Append("_")
        End If

        Dim words As String() = procedureType.Split(" "c)
        zOut.Append("(")
        For Each inString As String In words
            zOut.Append(inString.First.ToString().ToUpper())
        Next
        zOut.Append(")")
        Return zOut.ToString().Replace(" ", "_").Replace("""", "")
    End Function


    Public Function PrepareReportInfoAsync(ByVal manProcId As Guid) As Task(Of GARTARO.ReportPreviewPersonal.Report.Информация_для_отчета_АУ)
        ' Two report families share the type name Информация_для_отчета_АУ in different
        ' namespaces. The ReportPreviewPersonal one is built by PreparePersonal and serialized by
        ' PhysicalReportInfoXmlBuilder, while the ManagerProcedure one is built by Prepare and
        ' serialized by ReportInfoXmlBuilder. DateTime.Now is read when the task runs.
        Return Task.Run(Function() PrepareReportInfo(manProcId))
    End Function

    Public Function PrepareReportInfo(ByVal manProcId As Guid) As GARTARO.ReportPreviewPersonal.Report.Информация_для_отчета_АУ
        Return GARTARO.ReportPreviewPersonal.Report.ManagerReportData.PreparePersonal(manProcId, DateTime.Now)
    End Function

    Public Function BuildProcedureReportBytesAsync(ByVal info As GARTARO.ReportPreviewPersonal.Report.Информация_для_отчета_АУ) As Task(Of Byte())
        ' The two BuildProcedureReportBytesAsync overloads differ only in the namespace of their
        ' parameter, so the compile-time type of info picks the serializer.
        Return Task.Run(Function() BuildReportXml(info))
    End Function

    Public Function BuildReportXml(ByVal info As GARTARO.ReportPreviewPersonal.Report.Информация_для_отчета_АУ) As Byte()
        Return OBVEVO.DataExchange.Report.Xml.PhysicalReportInfoXmlBuilder.CreateActualXmlForReport(info)
    End Function

    Public Function PrepareProcedureReportAsync(ByVal manProcId As Guid) As Task(Of GARTARO.Data.CS.ManagerProcedure.Report.Информация_для_отчета_АУ)
        Return Task.Run(Function() PrepareProcedureReport(manProcId))
    End Function

    Public Function PrepareProcedureReport(ByVal manProcId As Guid) As GARTARO.Data.CS.ManagerProcedure.Report.Информация_для_отчета_АУ
        Return GARTARO.Data.CS.ManagerProcedure.Report.ManagerReportData.Prepare(manProcId, DateTime.Now)
    End Function

    Public Function BuildProcedureReportBytesAsync(ByVal info As GARTARO.Data.CS.ManagerProcedure.Report.Информация_для_отчета_АУ) As Task(Of Byte())
        Return Task.Run(Function() BuildProcedureReportXml(info))
    End Function

    Public Function BuildProcedureReportXml(ByVal info As GARTARO.Data.CS.ManagerProcedure.Report.Информация_для_отчета_АУ) As Byte()
        Return OBVEVO.DataExchange.Report.Xml.ReportInfoXmlBuilder.CreateActualXmlForReport(info)
    End Function

    Private Sub ShowOperationMessage()
        OBVEVO.Common.CS.Progress.ShowMessage("Операция выполняется")
    End Sub

    Public Function PrepareCurrentReportAsync() As Task(Of GARTARO.Data.CS.ManagerProcedure.Report.Информация_для_отчета_АУ)
        ' Runs BuildAuditorReportInfo on the thread pool. PrepareCurrentReport below reads
        ' AMAState.ManProcId at the moment it is called.
        Return Task.Run(Of GARTARO.Data.CS.ManagerProcedure.Report.Информация_для_отчета_АУ)(AddressOf BuildAuditorReportInfo)
    End Function

    Public Function PrepareCurrentReport() As GARTARO.Data.CS.ManagerProcedure.Report.Информация_для_отчета_АУ
        Return GARTARO.Data.CS.ManagerProcedure.Report.ManagerReportData.Prepare(AMAState.ManProcId, DateTime.Now)
    End Function

    Public Function SaveReportToStreamAsync(ByVal stream As Stream, ByVal data As MemoryStream) As Task(Of Boolean)
        Return Task.Run(Function() SaveReportToStream(stream, data))
    End Function

    Public Function SaveReportToStream(ByVal stream As Stream, ByVal data As MemoryStream) As Boolean
        ' MemoryStream.WriteTo copies the whole buffer regardless of data's Position, and stream
        ' is neither flushed nor closed here. The result is always True, so failures surface only
        ' as exceptions from the task.
        OBVEVO.Common.CS.Progress.ShowMessage("Сохрянаем отчет на диск")
        data.WriteTo(stream)
        Return True
    End Function

End Class

End Namespace
