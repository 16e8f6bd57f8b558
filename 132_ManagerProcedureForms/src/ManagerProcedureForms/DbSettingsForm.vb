' Lets the user choose MS Access or PostgreSQL, edit the connection values, test them and save
' them. On load, the values in Settings.Instance are copied into CurrentManagerSettings, which
' serves as the snapshot to fall back to. Testing and saving write the form's values into
' Settings.Instance, probe the database with DB.GetStatusDB, and then call ReopenDatabase to put
' the snapshot back. The one exception is a successful save, which needs status Ok or UpdateNeeded
' plus a passing license check; it reopens the connection from the new settings and closes with
' DialogResult.OK, while every other way out restores the snapshot and returns Cancel.
Imports System.ComponentModel
Imports System.Text.RegularExpressions
Imports OBVEVO.Common
Imports OBVEVO.Common.Validation
Imports OBVEVO.Data

Namespace ManagerProcedureForms


Public Class DbSettingsForm
    ''' <summary>
    ''' Entry in the type list: ToString supplies the text the list shows, and GetSelectedDBType
    ''' reads ConnectionType back from the selected entry.
    ''' </summary>
    Private Class DbTypeItem
        Public DisplayName As String
        Public ConnectionType As DB.DBConnectionType

        Public Sub New(name As String, type As DB.DBConnectionType)
            Me.DisplayName = name
            ConnectionType = type
        End Sub

        Public Overrides Function ToString() As String
            Return Me.DisplayName
        End Function
    End Class

    ''' <summary>
    ''' One complete set of connection values, taken either from Settings.Instance or from the form
    ''' controls, so two sets can be compared field by field.
    ''' </summary>
    Private Class DbSettingsData
        ''' <summary>
        ''' Holds "MA" or "PG" as InputManagerSettings writes it, and stays Nothing there when no
        ''' type is selected.
        ''' </summary>
        Public ConnectionTypeCode As String
        Public AccessDbPath As String
        Public Server As String
        Public Port As String
        Public DatabaseName As String
        Public User As String
        Public Password As String
        ''' <summary>
        ''' Filled only when Settings reports a local database; otherwise it stays Nothing, which VB
        ''' string comparison treats as equal to String.Empty.
        ''' </summary>
        Public LocalDbPath As String
        Public UseSsl As Boolean

        Public Sub New()

        End Sub

        Public Overrides Function Equals(obj As Object) As Boolean
            If obj Is Nothing AndAlso obj IsNot GetType(DbSettingsData) Then Return False
            Dim s As DbSettingsData = CType(obj, DbSettingsData)
            ' Every field, the password included, takes part, so a change to any single value
            ' makes ApplyDbSettings rewrite the settings.
            Return s.DatabaseName = DatabaseName AndAlso s.ConnectionTypeCode = ConnectionTypeCode AndAlso s.User = User AndAlso
                s.Server = Server AndAlso s.Port = Port AndAlso
                s.AccessDbPath = AccessDbPath AndAlso s.Password = Password AndAlso s.LocalDbPath = LocalDbPath AndAlso s.UseSsl = UseSsl
        End Function
    End Class

    ''' <summary>
    ''' Set once on load and never replaced, so ReopenDatabase always returns to the values the form
    ''' started with.
    ''' </summary>
    Private CurrentManagerSettings As DbSettingsData
    ''' <summary>
    ''' Becomes True only after a successful save; FormClosing reads it to choose between OK and
    ''' restoring the snapshot.
    ''' </summary>
    Private WasCancel As Boolean = False
    Private ReadOnly color_DefaultState As Color = Color.White
    Private ReadOnly color_ErrorState As Color = ValidationContext.GetBadValueColor()

    Private Sub ReadManagerSettings()
        CurrentManagerSettings = New DbSettingsData
        CurrentManagerSettings.DatabaseName = Settings.Instance.PGDBName
        CurrentManagerSettings.Password = Settings.Instance.PGDBPassword
        CurrentManagerSettings.AccessDbPath = Settings.Instance.ADBPath
        CurrentManagerSettings.Port = Settings.Instance.PGDBPort
        CurrentManagerSettings.Server = Settings.Instance.PGDBServer
        CurrentManagerSettings.ConnectionTypeCode = Settings.Instance.DBConnectionType
        CurrentManagerSettings.User = Settings.Instance.PGDBUser
        CurrentManagerSettings.UseSsl = Settings.Instance.PGSSL
        If Settings.Instance.IsLocalDB Then CurrentManagerSettings.LocalDbPath = Settings.Instance.AReplicaDBPath

    End Sub

    Private Sub btnCheckDbConnection_Click(sender As Object, e As EventArgs) Handles btnCheckDbConnection.Click
        CheckAndShowStatusDB()

    End Sub

    ''' <summary>
    ''' Applies the entered values only temporarily: Finally runs ReopenDatabase even after an
    ''' invalid-input return or an exception, so the connection always ends on the snapshot
    ''' settings.
    ''' </summary>
    Private Sub CheckAndShowStatusDB()
        Try
            If Not AllValid() Then Return
            ApplyDbSettings()
            Dim status As DB.StatusDB = DB.GetStatusDB()
            ' Stays True unless the database actually loaded (Ok or UpdateNeeded), so only a
            ' usable database is checked against the license.
            Dim isCorrectLicense As Boolean = True
            If status = DB.StatusDB.Ok OrElse status = DB.StatusDB.UpdateNeeded Then
                isCorrectLicense = IsValidLicense()
            End If
            ShowStatusDB(status, isCorrectLicense)
        Catch ex As Exception
            Alert.Error("Произошла ошибка: " & ex.Message, ex, Nothing)
        Finally
            ReopenDatabase()
        End Try
    End Sub

    Private Sub ShowStatusDB(status As DB.StatusDB, isCorrectLicense As Boolean)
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

        ' A failed license check overrides the status text chosen above; for example, Ok with a
        ' failing license shows the license message in red.
        If Not isCorrectLicense Then
            lblDbStatusValue.ForeColor = Color.Red
            lblDbStatusValue.Text = "База данных не подходит для текущей лицензии"
        End If
    End Sub

    Private Sub FillDBTypesList()
        DbTypeList.Items.Add(New DbTypeItem("MS Access", DB.DBConnectionType.MSAccess))
        DbTypeList.Items.Add(New DbTypeItem("PostgreSQL", DB.DBConnectionType.PostgreSQL))
    End Sub

    Private Sub RestoreManagerSettings()
        txtDbName.Text = CurrentManagerSettings.DatabaseName
        txtDbPassword.Text = CurrentManagerSettings.Password
        txtDbPort.Text = CurrentManagerSettings.Port
        txtDbServer.Text = CurrentManagerSettings.Server
        txtDbUser.Text = CurrentManagerSettings.User
        ' With a non-empty snapshot LocalDbPath the box shows that path, otherwise AccessDbPath;
        ' InputManagerSettings makes the same choice, so edits go back to the path that was shown.
        txtDbPath.Text = IIf(CurrentManagerSettings.LocalDbPath <> String.Empty, CurrentManagerSettings.LocalDbPath, CurrentManagerSettings.AccessDbPath)
        ' Putting the caret at the end and then scrolling to it keeps the file name visible when
        ' the path is longer than the box.
        txtDbPath.SelectionStart = txtDbPath.Text.Length
        cbSSL.Checked = CurrentManagerSettings.UseSsl
        'отслеживание начальной позиции курсора в поле пути к базе
        txtDbPath.ScrollToCaret()
    End Sub

    ''' <summary>
    ''' Builds a settings set from the controls; the path box fills LocalDbPath (keeping the
    ''' snapshot's AccessDbPath) when a local path was loaded, otherwise it fills AccessDbPath and
    ''' clears LocalDbPath.
    ''' </summary>
    Private Function InputManagerSettings() As DbSettingsData
        Dim result As DbSettingsData = New DbSettingsData
        result.DatabaseName = txtDbName.Text
        result.Password = txtDbPassword.Text
        If CurrentManagerSettings.LocalDbPath <> String.Empty Then
            result.LocalDbPath = txtDbPath.Text
            result.AccessDbPath = CurrentManagerSettings.AccessDbPath
        Else
            result.AccessDbPath = txtDbPath.Text
            result.LocalDbPath = String.Empty
        End If
        result.Port = txtDbPort.Text
        result.Server = txtDbServer.Text
        result.User = txtDbUser.Text
        result.UseSsl = cbSSL.Checked
        ' With nothing selected, no case matches and ConnectionTypeCode stays Nothing.
        Select Case GetSelectedDBType()
            Case DB.DBConnectionType.MSAccess
                result.ConnectionTypeCode = "MA"
            Case DB.DBConnectionType.PostgreSQL
                result.ConnectionTypeCode = "PG"
        End Select
        Return result
    End Function

    Public Sub BrowseDbPath()

        Dim openFileDialog As OpenFileDialog = New OpenFileDialog
        openFileDialog.Filter = "База данных (*.mdb)|*.mdb"
        ' The dialog starts in the folder of the current path only when that folder exists.
        If System.IO.Directory.Exists(System.IO.Path.GetDirectoryName(txtDbPath.Text)) Then openFileDialog.InitialDirectory = System.IO.Path.GetDirectoryName(txtDbPath.Text)

        If openFileDialog.ShowDialog <> DialogResult.OK Then Return
        txtDbPath.Text = openFileDialog.FileName
        'отслеживание начальной позиции курсора в поле пути к базе
        txtDbPath.SelectionStart = txtDbPath.Text.Length

        txtDbPath.ScrollToCaret()
    End Sub

    Public Sub ApplyDbSettings()
        ' Does nothing until ReadManagerSettings has created the snapshot.
        If CurrentManagerSettings Is Nothing Then Return
        Dim newSettings As DbSettingsData = InputManagerSettings()
        ' When the values match the snapshot, Settings and the open connection stay as they are,
        ' and the following status check runs against them.
        If CurrentManagerSettings.Equals(newSettings) Then Return
        ' The connection is closed before Settings changes, so the next status check connects with
        ' the new values.
        DB.CloseDatabaseConnection()
        UpdateDBStatus(newSettings)
    End Sub

    ''' <summary>
    ''' Only PostgreSQL input is checked; an Access path passes here and any problem shows up in the
    ''' status check instead.
    ''' </summary>
    Private Function AllValid() As Boolean
        If GetSelectedDBType() = DB.DBConnectionType.PostgreSQL Then Return ValidatePostgreSQLConnectionData()
        Return True
    End Function

    'Проверка на корректность ввода данных в форме
    Private Function ValidatePostgreSQLConnectionData() As Boolean
        ' Every check runs, without stopping at the first failure, so one result covers all five
        ' boxes.
        Dim valid As Boolean = True
        If Not IsValidDBServer(txtDbServer.Text) Then valid = False
        If Not IsValidDBPort(txtDbPort.Text) Then valid = False
        If Not IsValidDBName(txtDbName.Text) Then valid = False
        If Not IsValidDBuser(txtDbUser.Text) Then valid = False
        If Not IsValidDBPassword(txtDbPassword.Text) Then valid = False
        ' Raises the Validating handlers so each box is recoloured by its own check.
        ValidateChildren()

        If Not valid Then
            lblDbStatusValue.Text = "Неверно заданы данные для подключения"
            lblDbStatusValue.ForeColor = Color.Red
        End If

        Return valid
    End Function

    ''' <summary>
    ''' Writes the snapshot back into Settings and reopens from it, which undoes whatever
    ''' ApplyDbSettings changed.
    ''' </summary>
    Public Sub ReopenDatabase()
        DB.CloseDatabaseConnection()
        UpdateDBStatus(CurrentManagerSettings)
        DB.OpenDatabaseConnectionBySettingsConfig(False)
    End Sub

    ''' <summary>
    ''' The type code comes from data, but the fields to write depend on the type selected in the
    ''' list: with PostgreSQL selected, even an Access snapshot sets "MA" and writes only the
    ''' PostgreSQL fields.
    ''' </summary>
    Private Sub UpdateDBStatus(data As DbSettingsData)
        Settings.Instance.SetDBType(data.ConnectionTypeCode)
        Select Case GetSelectedDBType()
            Case DB.DBConnectionType.MSAccess
                Settings.Instance.SetDBPath(data.AccessDbPath)
                Settings.Instance.SetLocalDBPath(data.LocalDbPath)
            Case DB.DBConnectionType.PostgreSQL
                Settings.Instance.SetDBServer(data.Server)
                Settings.Instance.SetDBName(data.DatabaseName)
                Settings.Instance.SetDBPort(data.Port)
                Settings.Instance.SetDBUser(data.User)
                Settings.Instance.SetDBPassword(data.Password)
                Settings.Instance.SetSSL(data.UseSsl)
        End Select
        Settings.Instance.RestoreMachineSettings()
    End Sub

    Private Function GetSelectedDBType() As DB.DBConnectionType
        ' An index of -1 means no entry is selected, which maps to None; callers treat that as
        ' unsupported.
        If DbTypeList.SelectedIndex = -1 Then Return DB.DBConnectionType.None
        Return CType(DbTypeList.Items(DbTypeList.SelectedIndex), DbTypeItem).ConnectionType
    End Function

    Private Sub SetSelectedDBType(type As DB.DBConnectionType)
        ' Selects the entry with the given type; if none matches, the index stays -1 and no
        ' SelectedIndexChanged event fires.
        For i As Integer = 0 To DbTypeList.Items.Count - 1
            If (CType(DbTypeList.Items(i), DbTypeItem)).ConnectionType = type Then DbTypeList.SelectedIndex = i
        Next
    End Sub

    ''' <summary>
    ''' Only PostgreSQL boxes should validate and colour themselves, so their Validating events are
    ''' switched off for Access.
    ''' </summary>
    Private Sub ControlConnectionChecks(causesValidation As Boolean)
        txtDbServer.CausesValidation = causesValidation
        txtDbPort.CausesValidation = causesValidation
        txtDbName.CausesValidation = causesValidation
        txtDbUser.CausesValidation = causesValidation
        txtDbPassword.CausesValidation = causesValidation
    End Sub

    Private Sub SetDBSettingsVisibility(sender As Object, e As EventArgs) Handles DbTypeList.SelectedIndexChanged
        Dim type As DB.DBConnectionType = GetSelectedDBType()
        Select Case type
            Case DB.DBConnectionType.MSAccess
                tlpPGSettings.Visible = False
                tlpMASettings.Visible = True
            Case DB.DBConnectionType.PostgreSQL
                tlpMASettings.Visible = False
                tlpPGSettings.Visible = True
            Case Else
                tlpPGSettings.Visible = False
                tlpMASettings.Visible = False
                lblDbStatusValue.ForeColor = Color.Red
                lblDbStatusValue.Text = "Данный тип базы данных не поддерживается"
        End Select

        ' Validation is enabled only when PostgreSQL is selected, so switching to Access stops
        ' those boxes from validating.
        ControlConnectionChecks(type = DB.DBConnectionType.PostgreSQL)
        'Проверяем состояние базы данных при текущих настройках
        If type <> DB.DBConnectionType.None Then CheckAndShowStatusDB()
    End Sub

    ''' <summary>
    ''' Captures the old type first and fills the text boxes before choosing the list entry, because
    ''' selecting it runs a status check that reads those boxes.
    ''' </summary>
    Private Sub InitFormControls()
        Dim oldType = DB.GConnectionType

        RestoreManagerSettings()
        FillDBTypesList()
        SetSelectedDBType(oldType)
    End Sub

    Private Sub LinkChangeDataBasePath_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkChangeDataBasePath.LinkClicked
        BrowseDbPath()
    End Sub

    ''' <summary>
    ''' On success this keeps the new values in Settings, reopens from them and closes; on any
    ''' failure it shows why and restores the snapshot with ReopenDatabase.
    ''' </summary>
    Private Sub btnSaveDbSettings_Click(sender As Object, e As EventArgs) Handles btnSaveDbSettings.Click
        Dim status As DB.StatusDB
        Dim isCorrectLicense As Boolean

        Try
            If Not AllValid() Then Return
            ApplyDbSettings()
        Catch ex As Exception
            Alert.Error("Произошла ошибка: " & ex.Message, ex, Nothing)
            ReopenDatabase()
            Return
        End Try

        status = DB.GetStatusDB()
        isCorrectLicense = True

        'проверяем на соответствие текущей лицензии только когда загрузка была успешна
        If status = DB.StatusDB.Ok OrElse status = DB.StatusDB.UpdateNeeded Then
            'можно не проверять лицензию в случае если в базе нет никаких данных
            isCorrectLicense = IsValidLicense()
            ' The status label is updated before deciding, so a license failure is also visible on
            ' the form.
            ShowStatusDB(status, isCorrectLicense)

            If isCorrectLicense Then
                ' Set before Close so FormClosing returns OK and does not roll back the saved
                ' values.
                WasCancel = True
                DB.CloseDatabaseConnection(DB.g_Connection)
                DB.OpenDatabaseConnectionBySettingsConfig(False)
                Close()
                Return
            Else
                Alert.Warning(Me, "Сохранение невозможно, так как база данных не подходит для текущей лицензии")
                ReopenDatabase()
                Return
            End If
        End If

        ' Reached only for statuses other than Ok and UpdateNeeded; the warning quotes the label
        ' text just set.
        ShowStatusDB(status, isCorrectLicense)
        Alert.Warning(Me, "Сохранение невозможно. Состояние базы: """ & lblDbStatusValue.Text & """")
        ReopenDatabase()
    End Sub

    Private Function IsValidLicense() As Boolean
        Dim isCorrectLicense As Boolean = True
        ' When ManagerBO.GetAllCount reports zero records, the license is not consulted and the
        ' database counts as valid.
        If BO.ManagerBO.GetAllCount(DB.g_Connection) <> 0 Then
            isCorrectLicense = LicenseManager3.IsManagerLicenseValid()
        End If

        Return isCorrectLicense
    End Function

    ''' <summary>
    ''' Runs for both the Cancel button and the window's close box, so every exit without a
    ''' successful save restores the snapshot.
    ''' </summary>
    Private Sub FormDbSettings_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If WasCancel Then
            DialogResult = DialogResult.OK
        Else
            ReopenDatabase()
            DialogResult = DialogResult.Cancel
        End If
    End Sub

    Private Sub btnCancelDbSettings_Click(sender As Object, e As EventArgs) Handles btnCancelDbSettings.Click
        Close()
    End Sub

    Private Sub txtDbServer_Validating(sender As Object, e As CancelEventArgs) Handles txtDbServer.Validating
        ValidateAndColorize(txtDbServer, AddressOf IsValidDBServer)
    End Sub

    Private Sub txtDbPort_Validating(sender As Object, e As CancelEventArgs) Handles txtDbPort.Validating
        ValidateAndColorize(txtDbPort, AddressOf IsValidDBPort)
    End Sub

    Private Sub txtDbName_Validating(sender As Object, e As CancelEventArgs) Handles txtDbName.Validating
        ValidateAndColorize(txtDbName, AddressOf IsValidDBName)
    End Sub

    Private Sub txtDbUser_Validating(sender As Object, e As CancelEventArgs) Handles txtDbUser.Validating
        ValidateAndColorize(txtDbUser, AddressOf IsValidDBuser)
    End Sub

    Private Sub txtDbPassword_Validating(sender As Object, e As CancelEventArgs) Handles txtDbPassword.Validating
        ValidateAndColorize(txtDbPassword, AddressOf IsValidDBPassword)
    End Sub

    ''' <summary>
    ''' Colours the box white when its check passes and with the shared bad-value colour when it
    ''' fails; it never cancels focus changes.
    ''' </summary>
    Private Sub ValidateAndColorize(textBox As TextBox, validator As Func(Of String, Boolean))
        If validator(textBox.Text) Then
            textBox.BackColor = color_DefaultState
        Else
            textBox.BackColor = color_ErrorState
        End If
    End Sub

    Private Function IsValidDBServer(value As String) As Boolean
        Return Not String.IsNullOrEmpty(value)
    End Function

    Private Function IsValidDBPort(value As String) As Boolean
        ' Accepts only a non-empty string of digits, e.g. "5432" passes while "54a2" or "-1"
        ' fails; there is no range check.
        Return Not String.IsNullOrEmpty(txtDbPort.Text) AndAlso
            Not Regex.IsMatch(txtDbPort.Text, "[^0-9]")
    End Function

    Private Function IsValidDBName(value As String) As Boolean
        Return Not String.IsNullOrEmpty(value)
    End Function

    Private Function IsValidDBuser(value As String) As Boolean
        Return Not String.IsNullOrEmpty(value)
    End Function

    Private Function IsValidDBPassword(value As String) As Boolean
        Return Not String.IsNullOrEmpty(value)
    End Function

    ''' <summary>
    ''' Reading the snapshot must come first, because InitFormControls fills the boxes from it.
    ''' </summary>
    Private Sub FormDbSettings_Load(sender As Object, e As EventArgs) Handles Me.Load
        ReadManagerSettings()
        InitFormControls()
    End Sub

End Class
End Namespace
