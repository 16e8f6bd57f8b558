Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Common
Imports OBVEVO.Common.Validation
Imports System.ComponentModel
Imports System.Text.RegularExpressions

Namespace CreditorClaims
''' <summary>
''' Экранная форма, используется для редактирования настроек подключения к базе данных.
''' </summary>
Public Class DbSettingsForm

#Region "Private fields"
    ''' <summary>
    ''' These are the baseline for both change detection in ApplyFormSettings and every restore.
    ''' </summary>
    Private _settings As DbSettingsData                           ' Исходные настройки, выведенные на форму

    Private mCloseFormResult As Boolean = False
#End Region

#Region "Constants"
    ''' <summary>
    ''' Цвет фона, если введено корректное значение в поле формы.
    ''' </summary>
    Private ReadOnly _goodValueColor As Color = Color.White

    ''' <summary>
    ''' Цвет фона, если введено неверное значение в поле формы.
    ''' </summary>
    Private ReadOnly _badValueColor As Color = ValidationContext.GetBadValueColor()
#End Region

#Region "Form general events"
    ''' <summary>
    ''' Конструктор.
    ''' </summary>
    Public Sub New()

        ' Этот вызов является обязательным для конструктора форм Windows Forms.
        InitializeComponent()

        ' Добавьте все инициализирующие действия после вызовите InitializeComponent().

    End Sub

    ''' <summary>
    ''' Загружает настройки системы для редактирования.
    ''' </summary>
    Private Sub _LoadSettings()
        _settings = New DbSettingsData()

        _settings.Database = Settings.Instance.PGDBName
        _settings.Password = Settings.Instance.PGDBPassword
        _settings.DbPath = Settings.Instance.ADBPath
        _settings.Port = Settings.Instance.PGDBPort
        _settings.Server = Settings.Instance.PGDBServer
        _settings.ConnectionCode = Settings.Instance.DBConnectionType
        _settings.User = Settings.Instance.PGDBUser

        _settings.SslEnabled = Settings.Instance.PGSSL

        If Settings.Instance.IsLocalDB Then
            ' LocalDbPath is filled only for a local database. Otherwise it stays Nothing, which
            ' VB string comparison treats as equal to String.Empty.
            _settings.LocalDbPath = Settings.Instance.AReplicaDBPath
        End If
    End Sub

    ' Событие: "Форма закрывается" *************************************************************************************
    ''' <summary>
    ''' Обработчик события, происходящего при закрытии формы.
    ''' </summary>
    ''' <param name="sender">Объект, вызвавший событие.</param>
    ''' <param name="e">Аргументы события.</param>
    Private Sub FormDBSettings_FormClosing(sender As System.Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' mCloseFormResult is set only by a successful save. Any other close, whether by Cancel or
        ' by the window's close box, reverts to the original settings and returns Cancel.
        If mCloseFormResult = True Then
            DialogResult = Windows.Forms.DialogResult.OK
            Return
        End If

        RestoreSettings()

        DialogResult = Windows.Forms.DialogResult.Cancel

    End Sub

    ' Событие: "Форма загружается" ************************************************************************************
    ''' <summary>
    ''' Обработчик события, происходящего при загрузке формы.
    ''' </summary>
    ''' <param name="sender">Объект, вызвавший событие.</param>
    ''' <param name="e">Аргументы события.</param>
    Private Sub FormDBSettings_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        _LoadSettings()
        ' Settings are shown before the type list is filled and selected. Selecting a type raises
        ' SelectedIndexChanged, which runs a connection check that reads the text boxes, so they
        ' must already hold the loaded values.
        _SetCheckDbSettings()

    End Sub
#End Region

#Region "Public methods"
    ''' <summary>
    ''' Выводит настройки на форму.
    ''' </summary>
    Private Sub _RestoreSettingsValues()
        txtDbName.Text = _settings.Database
        txtDbPassword.Text = _settings.Password

        txtDbPort.Text = _settings.Port

        txtDbServer.Text = _settings.Server

        txtDbUser.Text = _settings.User
        ' With a local replica path, the text box shows and edits that path instead of DbPath.
        txtDbPath.Text = IIf(_settings.LocalDbPath <> String.Empty, _settings.LocalDbPath, _settings.DbPath)

        ' The caret is put at the end and scrolled to, so the file name of a long path stays
        ' visible.
        txtDbPath.SelectionStart = txtDbPath.Text.Length
        cbSSL.Checked = _settings.SslEnabled

        txtDbPath.ScrollToCaret()
    End Sub

    ''' <summary>
    ''' Собирает и возвращает текущие значения настроек, отраженные на форме.
    ''' </summary>
    ''' <returns>Текущее значения настроек, отраженные на форме.</returns>
    Private Function _CollectFormSettings() As DbSettingsData
        Dim settings As New DbSettingsData

        settings.Database = txtDbName.Text
        settings.Password = txtDbPassword.Text

        ' This must mirror the choice in _RestoreSettingsValues. In local mode DbPath is carried
        ' over unchanged, so only LocalDbPath can differ.
        If _settings.LocalDbPath <> String.Empty Then
            settings.LocalDbPath = txtDbPath.Text
            settings.DbPath = _settings.DbPath
        Else
            settings.DbPath = txtDbPath.Text
            settings.LocalDbPath = String.Empty
        End If

        settings.Port = txtDbPort.Text

        settings.Server = txtDbServer.Text

        settings.User = txtDbUser.Text

        settings.SslEnabled = cbSSL.Checked

        ' For any other type, ConnectionCode stays Nothing, so the collected settings never equal
        ' the loaded ones.
        Select Case _GetCurrentDBType()
            Case DB.DBConnectionType.MSAccess
                settings.ConnectionCode = "MA"
            Case DB.DBConnectionType.PostgreSQL
                settings.ConnectionCode = "PG"
        End Select

        Return settings
    End Function

    ' Событие: "Кнопка БД" *********************************************************************************************
    ''' <summary>
    ''' Обработчик события, происходящего при нажатии на ссылку "Изменить..." выбора расположения базы данных.
    ''' </summary>
    ''' <param name="Sender">Объект, вызвавший событие.</param>
    ''' <param name="e">Аргументы события.</param>
    Private Sub ChangeDataBasePath(Sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkChangeDataBasePath.LinkClicked
        BrowseDbPath()
    End Sub

    ''' <summary>
    ''' Открывает диалог выбора файла базы данных.
    ''' </summary>
    Public Sub BrowseDbPath()
        Dim ofdDataBasePath As OpenFileDialog = New OpenFileDialog

        ofdDataBasePath.Filter = "База данных (*.mdb)|*.mdb"

        ' InitialDirectory is set only for an existing folder. For "C:\", GetDirectoryName returns
        ' Nothing and Directory.Exists(Nothing) is False.
        If Not String.IsNullOrWhiteSpace(txtDbPath.Text) AndAlso IO.Directory.Exists(IO.Path.GetDirectoryName(txtDbPath.Text)) Then
            ofdDataBasePath.InitialDirectory = IO.Path.GetDirectoryName(txtDbPath.Text)
        End If


        ' If the dialog is cancelled, the current path is left unchanged.
        If ofdDataBasePath.ShowDialog() = Windows.Forms.DialogResult.OK Then
            txtDbPath.Text = ofdDataBasePath.FileName
            txtDbPath.SelectionStart = txtDbPath.Text.Length
            txtDbPath.ScrollToCaret()

        End If
    End Sub

    ' Событие: "Кнопка проверить подключение" **************************************************************************
    ''' <summary>
    ''' Обработчик события, происходящего при нажатии на кнопку "Проверить подключение к базе данных".
    ''' </summary>
    ''' <param name="Sender">Объект, вызвавший событие.</param>
    ''' <param name="e">Аргументы события.</param>
    Private Sub CheckDbConnection(Sender As Object, e As EventArgs) Handles btnCheckDbConnection.Click
        _CheckDbSettings()
    End Sub

    ' Событие: "Кнопка сохраняет настройки" *****************************************************************************
    ''' <summary>
    ''' Обработчик события, происходящего при нажатии на кнопку "Сохранить".
    ''' </summary>
    ''' <param name="Sender">Объект, вызвавший событие.</param>
    ''' <param name="e">Аргументы события.</param>
    Private Sub btnSaveDbSettings_Click(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles btnSaveDbSettings.Click
        Dim dbStatus As DB.StatusDB
        Dim fullLicence As Boolean

        Try
            If Not IsDbFieldsValid() Then
                Exit Sub
            End If

            ' Применяем настройки с формы.
            ApplyFormSettings()
        Catch ex As Exception
            Alert.Error("Произошла ошибка: " & ex.Message, ex)
            ' On any failure while applying, the original settings are put back so the application
            ' keeps its previous connection.
            RestoreSettings()
            Exit Sub
        End Try

        dbStatus = DB.GetStatusDB()

        fullLicence = True
        ' Only Ok and UpdateNeeded allow saving. Every other status is shown, and the
        ' original settings are restored.
        If dbStatus = DB.StatusDB.Ok OrElse dbStatus = DB.StatusDB.UpdateNeeded Then
            fullLicence = _CanJoinNonFullLicence()

            ShowDbStatus(dbStatus, fullLicence)

            ' Сохраняем настройки, если они прошли проверку.
            If fullLicence Then
                ' The flag is set before Close so that FormClosing keeps the new settings instead
                ' of restoring the old ones.
                mCloseFormResult = True
                DB.CloseDatabaseConnection(DB.g_Connection)
                ' The connection is reopened from the settings that ApplyFormSettings has just
                ' written.
                DB.OpenDatabaseConnectionBySettingsConfig(False)
                Close()
                Exit Sub
            End If

            Alert.Warning(Me, "Сохранение невозможно, так как база данных не подходит для текущей лицензии")
            RestoreSettings()
            Exit Sub
        End If

        ' Вывод на форму сообщения о невозможности сохранения настроек.
        ShowDbStatus(dbStatus, fullLicence)

        ' The message reads lblDbStatusValue, so ShowDbStatus must run before it.
        Alert.Warning(Me, "Сохранение невозможно. Состояние базы: """ & lblDbStatusValue.Text & """")

        RestoreSettings()
    End Sub

    ''' <summary>
    ''' Выводит на форму состояние базы данных.
    ''' </summary>
    ''' <param name="status">Состояние базы данных.</param>
    ''' <param name="fullLicence">Подходит ли база данных для текущей лицензии.</param>
    Private Sub ShowDbStatus(status As DB.StatusDB, fullLicence As Boolean)
        Select Case status
            Case DB.StatusDB.ConnectionError
                lblDbStatusValue.Text = "Не удалось подключиться к базе данных"
                lblDbStatusValue.ForeColor = Color.Red
            Case DB.StatusDB.NotExist
                If DB.GConnectionType = DB.DBConnectionType.MSAccess Then
                    lblDbStatusValue.Text = "Файл базы данных не найден"
                    lblDbStatusValue.ForeColor = Color.Red
                Else
                    lblDbStatusValue.Text = "БД PostgreSQL не существует"
                    lblDbStatusValue.ForeColor = Color.Red
                End If
            Case DB.StatusDB.NewDatabase
                lblDbStatusValue.Text = "Используется новая база данных"
                lblDbStatusValue.ForeColor = Color.Red
            Case DB.StatusDB.Ok
                lblDbStatusValue.Text = "Нормальное"
                lblDbStatusValue.ForeColor = Color.Green
            Case DB.StatusDB.UpdateNeeded
                lblDbStatusValue.Text = "Нормальное, но потребуется обновление"
                lblDbStatusValue.ForeColor = Color.Green
            Case DB.StatusDB.WrongCredentials
                lblDbStatusValue.Text = "Введены неверный логин или пароль пользователя"
                lblDbStatusValue.ForeColor = Color.Red
            Case DB.StatusDB.NoAccess
                lblDbStatusValue.Text = "Нет доступа к СУБД PostgreSQL"
                lblDbStatusValue.ForeColor = Color.Red
        End Select

        ' A licence mismatch overrides the status text and colour set above, including for
        ' Ok.
        If Not fullLicence Then
            lblDbStatusValue.ForeColor = Color.Red
            lblDbStatusValue.Text = "База данных не подходит для текущей лицензии"
        End If
    End Sub

    ''' <summary>
    ''' Метод проверки возможности присоединения к указанной базе при отсутствии полной лицензии
    ''' </summary>
    ''' <returns>
    ''' Возвращает True, если лицензия соответвует допустимой для запуска</returns>
    Private Function _CanJoinNonFullLicence() As Boolean
        Dim _ret As Boolean = True
        Dim dict As New ManagerBO.NonFullLicenceCheckResult
        ' The licence check runs only if managers exist and the edition is not "Enterprise". A
        ' database with no managers always passes.
        If ManagerBO.GetAll(Nothing).Manager.Count <> 0 AndAlso WorkspaceState.ProductEdition <> "Enterprise" Then
            dict = ManagerBO.ValidateAMABeforeRunning
            _ret = dict.IsValid

        End If
        Return _ret
    End Function

    ' Событие: "Форма закрывается по кнопке закрыть" ******************************************************************************
    ''' <summary>
    ''' Обработчик события, происходящего при нажатии на кнопку "Отмена".
    ''' </summary>
    ''' <param name="Sender">Объект, вызвавший событие.</param>
    ''' <param name="e">Аргументы события.</param>
    Private Sub btnCancelDbSettings_Click(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelDbSettings.Click

        Close()

    End Sub

    ' Событие: "Поле изменено и проверяется" ***************************************************************************
    ''' <summary>
    ''' Обработчик события, происходящего при проверке текстового поля "Сервер".
    ''' </summary>
    ''' <param name="Sender">Объект, вызвавший событие.</param>
    ''' <param name="e">Аргументы события.</param>
    Private Sub _CheckDbServerValidation(ByVal Sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtDbServer.Validating
        _CheckField(txtDbServer, AddressOf _IsDbServerValid)
    End Sub

    ''' <summary>
    ''' Обработчик события, происходящего при проверке текстового поля "Порт".
    ''' </summary>
    ''' <param name="Sender">Объект, вызвавший событие.</param>
    ''' <param name="e">Аргументы события.</param>
    Private Sub _CheckDbPortValidation(ByVal Sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtDbPort.Validating
        _CheckField(txtDbPort, AddressOf _IsDbPortValid)
    End Sub

    ''' <summary>
    ''' Обработчик события, происходящего при проверке текстового поля "Наименование".
    ''' </summary>
    ''' <param name="Sender">Объект, вызвавший событие.</param>
    ''' <param name="e">Аргументы события.</param>
    Private Sub _CheckDbNameValidation(ByVal Sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtDbName.Validating
        _CheckField(txtDbName, AddressOf _IsDbNameValid)
    End Sub

    ''' <summary>
    ''' Обработчик события, происходящего при проверке текстового поля "Пользователь".
    ''' </summary>
    ''' <param name="Sender">Объект, вызвавший событие.</param>
    ''' <param name="e">Аргументы события.</param>
    Private Sub _CheckDbUserValidation(ByVal Sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtDbUser.Validating
        _CheckField(txtDbUser, AddressOf _IsDbUserValid)
    End Sub

    ''' <summary>
    ''' Обработчик события, происходящего при проверке текстового поля "Пароль".
    ''' </summary>
    ''' <param name="Sender">Объект, вызвавший событие.</param>
    ''' <param name="e">Аргументы события.</param>
    Private Sub _CheckDbPasswordValidation(ByVal Sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtDbPassword.Validating
        _CheckField(txtDbPassword, AddressOf _IsDbPasswordValid)
    End Sub

    ''' <summary>
    ''' Only the background colour changes. e.Cancel is never set, so focus can leave an invalid
    ''' field.
    ''' </summary>
    Private Sub _CheckField(textBox As TextBox, validator As Func(Of String, Boolean))
        If validator(textBox.Text) Then
            textBox.BackColor = _goodValueColor
        Else
            textBox.BackColor = _badValueColor
        End If
    End Sub

    Private Function _IsDbServerValid(value As String) As Boolean
        Return String.IsNullOrEmpty(value) = False
    End Function

    Private Function _IsDbPortValid(value As String) As Boolean
        ' Only the digits 0-9 are accepted. "5432" passes, while "5432a", " 5432" and an empty
        ' field fail.
        Return (Not (String.IsNullOrEmpty(txtDbPort.Text)) _
                AndAlso (Not (System.Text.RegularExpressions.Regex.IsMatch(txtDbPort.Text, "[^0-9]"))))
    End Function

    Private Function _IsDbNameValid(value As String) As Boolean
        Return String.IsNullOrEmpty(value) = False
    End Function

    Private Function _IsDbUserValid(value As String) As Boolean
        Return String.IsNullOrEmpty(value) = False
    End Function

    Private Function _IsDbPasswordValid(value As String) As Boolean
        Return String.IsNullOrEmpty(value) = False
    End Function

#End Region

#Region "Private methods"
    ''' <summary>
    ''' Проверяет поля настроек для выбранного типа базы данных.
    ''' </summary>
    ''' <returns>True, если поля заданы корректно.</returns>
    Private Function IsDbFieldsValid() As Boolean
        Dim result As Boolean

        ' Only the PostgreSQL fields are checked, and any other type passes without checks.
        If _GetCurrentDBType() = DB.DBConnectionType.PostgreSQL Then
            result = _IsPgFieldsValid()
        Else
            result = True
        End If

        Return result
    End Function

    ''' <summary>
    ''' Проверяет поля настроек подключения к PostgreSQL.
    ''' </summary>
    ''' <returns>True, если поля заданы корректно.</returns>
    Private Function _IsPgFieldsValid() As Boolean
        Dim result As Boolean = True

        If Not _IsDbServerValid(txtDbServer.Text) Then
            result = False
        End If
        If Not _IsDbPortValid(txtDbPort.Text) Then
            result = False
        End If
        If Not _IsDbNameValid(txtDbName.Text) Then
            result = False
        End If
        If Not _IsDbUserValid(txtDbUser.Text) Then
            result = False
        End If
        If Not _IsDbPasswordValid(txtDbPassword.Text) Then
            result = False
        End If

        ' ValidateChildren only recolours the fields through their Validating handlers. The result
        ' returned here comes from the checks above.
        ValidateChildren()

        If Not result Then
            lblDbStatusValue.Text = "Неверно заданы данные для подключения"
            lblDbStatusValue.ForeColor = Color.Red
        End If

        Return result
    End Function

#Region "DB Type settings"
    ''' <summary>
    ''' Добавляет типы баз данных в соответствующий Combobox.
    ''' </summary>
    Private Sub _FillDBType()
        DbTypeList.Items.Add(New DbTypeItem("MS Access", DB.DBConnectionType.MSAccess))
        DbTypeList.Items.Add(New DbTypeItem("PostgreSQL", DB.DBConnectionType.PostgreSQL))
    End Sub

    ''' <summary>
    ''' Применяет текущие значения настроек, заданные на форме.
    ''' </summary>
    Public Sub ApplyFormSettings()
        ' _settings is Nothing until Load has run, and then nothing is applied.
        If _settings IsNot Nothing Then
            ' Собираем значения настроек.
            Dim currentSettings As DbSettingsData = _CollectFormSettings()

            ' Если настройки изменились, применяем их.
            If Not _settings.Equals(currentSettings) Then
                ' Закрываем старое соединение.
                DB.CloseDatabaseConnection()

                ' Применяем новые настройки.
                _SetDbTypeSettings(currentSettings)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Возвращает текущее состояние комбобокса
    ''' </summary>
    ''' <returns>Выбранный тип базы данных.</returns>
    Private Function _GetCurrentDBType() As DB.DBConnectionType
        If DbTypeList.SelectedIndex = -1 Then
            ' SelectedIndex is -1 before the list is filled or when no type matched the stored
            ' setting.
            Return DB.DBConnectionType.None
        Else
            Return CType(DbTypeList.Items(DbTypeList.SelectedIndex), DbTypeItem).ConnectionType
        End If

    End Function


    Private Sub _SetCurrentDBType(dbtype As DB.DBConnectionType)
        For i As Integer = 0 To DbTypeList.Items.Count - 1
            If CType(DbTypeList.Items(i), DbTypeItem).ConnectionType = dbtype Then
                ' Setting SelectedIndex raises SelectedIndexChanged, which shows the matching
                ' panel and runs _CheckDbSettings. If no item matches, for example with NotSetDb,
                ' nothing is selected and no check runs.
                DbTypeList.SelectedIndex = i

            End If
        Next
    End Sub

    ''' <summary>
    ''' Включает или отключает проверку полей настроек.
    ''' </summary>
    Private Sub _EnableFieldsValidation(enabled As Boolean)


        txtDbServer.CausesValidation = enabled
        txtDbPort.CausesValidation = enabled
        txtDbName.CausesValidation = enabled
        txtDbUser.CausesValidation = enabled
        txtDbPassword.CausesValidation = enabled

    End Sub

    ''' <summary>
    '''  Обработка изменения в combobox типа базы
    ''' </summary>
    ''' <param name="Sender">Объект, вызвавший событие.</param>
    ''' <param name="e">Аргументы события.</param>
    Private Sub DbTypeList_SelectedIndexChanged(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles DbTypeList.SelectedIndexChanged

        Dim dbtype As DB.DBConnectionType = _GetCurrentDBType()

        Select Case dbtype
            Case DB.DBConnectionType.MSAccess

                tlpPGSettings.Visible = False
                tlpMASettings.Visible = True
            Case DB.DBConnectionType.PostgreSQL

                tlpMASettings.Visible = False
                tlpPGSettings.Visible = True
            Case Else

                tlpPGSettings.Visible = False
                tlpMASettings.Visible = False

                ' This branch is reached for NotSetDb, and both settings panels are hidden.
                lblDbStatusValue.ForeColor = Color.Red
                lblDbStatusValue.Text = "Данный тип базы данных не поддерживается"
        End Select

        ' CausesValidation is on only for PostgreSQL, so in Access mode the hidden server fields
        ' raise no Validating events.
        _EnableFieldsValidation(dbtype = DB.DBConnectionType.PostgreSQL)

        ' Проверяем подключение, если тип базы данных выбран.
        If dbtype <> DB.DBConnectionType.None Then
            ' Choosing a type applies the form's values for the duration of the check only.
            ' _CheckDbSettings then restores the original connection.
            _CheckDbSettings()
        End If
    End Sub

    ''' <summary>
    ''' Выводит настройки на форму и выбирает в списке текущий тип базы данных.
    ''' </summary>
    Private Sub _SetCheckDbSettings()
        Dim dbtype As DB.DBConnectionType = DB.GConnectionType

        ' Выводим настройки на форму.
        _RestoreSettingsValues()

        ' Заполняем выпадающий список выбора типа БД.
        _FillDBType()

        ' Выбираем в выпадающем списке соответствующее настройке значение.
        _SetCurrentDBType(dbtype)
    End Sub
#End Region

#Region "Choose the DB file"
    ''' <summary>
    ''' Проверяет корректность параметров настроек формы без выполнения сохранения настроек.
    ''' </summary>
    Private Sub _CheckDbSettings()
        Dim dbStatus As DB.StatusDB

        ' Обработка неподходящих входных данных для подключения, вывод сообщения о неверном входном сообщении.
        Try
            Dim fullLicence As Boolean = True
            If Not IsDbFieldsValid() Then
                Exit Sub
            End If
            ' Применяем настройки с формы.
            ApplyFormSettings()

            dbStatus = DB.GetStatusDB()

            If dbStatus = DB.StatusDB.Ok OrElse dbStatus = DB.StatusDB.UpdateNeeded Then
                fullLicence = _CanJoinNonFullLicence()
            End If

            ShowDbStatus(dbStatus, fullLicence)

        Catch ex As Exception
            Alert.Error("Произошла ошибка: " & ex.Message, ex)
        Finally
            ' Exit Sub inside Try still runs Finally, so the original settings are reapplied even
            ' when the fields are invalid. A check never leaves the form's values in effect.
            RestoreSettings()
        End Try

    End Sub

    ''' <summary>
    ''' Восстанавливает исходные настройки подключения и заново открывает соединение.
    ''' </summary>
    Public Sub RestoreSettings()
        DB.CloseDatabaseConnection()

        ' Возвращаем исходные настройки.
        _SetDbTypeSettings(_settings)

        ' Открываем соединение по настройкам.
        DB.OpenDatabaseConnectionBySettingsConfig(False)
    End Sub

    Private Sub _SetDbTypeSettings(cust As DbSettingsData)
        Settings.Instance.SetDBType(cust.ConnectionCode)

        ' The branch follows the type selected in the list, while the type itself is set from
        ' cust.ConnectionCode. Only that type's group of fields is written, and the other group's
        ' stored values stay as they were.
        Select Case _GetCurrentDBType()
            Case DB.DBConnectionType.MSAccess
                Settings.Instance.SetDBPath(cust.DbPath)
                Settings.Instance.SetLocalDBPath(cust.LocalDbPath)
            Case DB.DBConnectionType.PostgreSQL
                Settings.Instance.SetDBServer(cust.Server)
                Settings.Instance.SetDBName(cust.Database)
                Settings.Instance.SetDBPort(cust.Port)
                Settings.Instance.SetDBUser(cust.User)
                Settings.Instance.SetDBPassword(cust.Password)

                Settings.Instance.SetSSL(cust.SslEnabled)
        End Select

        Settings.Instance.RestoreMachineSettings()
    End Sub

#End Region

#End Region

#Region "Nested types"
    ''' <summary>
    ''' Элемент списка типов баз данных.
    ''' </summary>
    Private Class DbTypeItem
        Public DisplayName As String
        Public ConnectionType As DB.DBConnectionType

        Public Sub New(name As String, dbType As DB.DBConnectionType)
            DisplayName = name
            ConnectionType = dbType
        End Sub

        ''' <summary>
        ''' The combo box shows items through ToString.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return DisplayName
        End Function
    End Class

    ''' <summary>
    ''' Набор настроек подключения к базе данных.
    ''' </summary>
    Private Class DbSettingsData
        Public ConnectionCode As String
        Public DbPath As String
        Public Server As String
        Public Port As String
        Public Database As String
        Public User As String
        Public Password As String
        Public LocalDbPath As String
        Public SslEnabled As Boolean

        Public Sub New()
        End Sub

        Public Overrides Function Equals(obj As Object) As Boolean
            Dim result As Boolean

            If obj Is Nothing AndAlso obj IsNot GetType(DbSettingsData) Then
                result = False
            Else
                ' Equality compares every field, so a change to either the path group or the
                ' PostgreSQL group counts as a change.
                Dim other As DbSettingsData = CType(obj, DbSettingsData)
                result = other.Database = Database _
                    AndAlso other.ConnectionCode = ConnectionCode _
                    AndAlso other.User = User _
                    AndAlso other.Server = Server _
                    AndAlso other.Port = Port _
                    AndAlso other.DbPath = DbPath _
                    AndAlso other.Password = Password _
                    AndAlso other.LocalDbPath = LocalDbPath _
                    AndAlso other.SslEnabled = SslEnabled
            End If

            Return result
        End Function
    End Class
#End Region
End Class
End Namespace
