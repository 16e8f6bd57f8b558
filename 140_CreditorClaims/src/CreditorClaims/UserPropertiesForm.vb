' Provides a dialog that creates a new user or edits an existing user's login, access level and
' password. On load, an empty user id means a new row is built; any other id loads that user from
' the store. Validation runs on every text change and whenever the password panel is shown or
' hidden, and it enables or disables OK. On OK, the login is checked for uniqueness, the fields
' are written into the row, and the row is then created or updated.
Imports OBVEVO.Common.Validation
Imports OBVEVO.Common.Util
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Analytics
Imports OBVEVO.Data.DBCommon
Imports OBVEVO.Data.BO


Namespace CreditorClaims
Public Class UserPropertiesForm
    Inherits System.Windows.Forms.Form


#Region " Windows Form Designer generated code "
    ''' <summary>
    ''' Guid.Empty is the marker for a new user. The Load handler derives _isNewUser from this
    ''' field.
    ''' </summary>
    Protected _userId As Guid = Guid.Empty
    Protected _isNewUser As Boolean
    Protected _changePasswordMode As Boolean
    Protected _userData As UserDS

    Public Sub New()
        MyBase.New()

        InitializeComponent()

        GoogleAnalytics.Instance.SendScreen(Me.Text)

    End Sub

    ''' <summary>
    ''' When changePasswordOnly is True, Load shows only the password fields and disables the login
    ''' box and the access level choice.
    ''' </summary>
    Public Sub New(ByVal userId As Guid, Optional ByVal changePasswordOnly As Boolean = False)
        Me.New()

        Me._userId = userId
        Me._changePasswordMode = changePasswordOnly

    End Sub

#End Region

    Private Sub Initialize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The first = assigns and the second compares, so _isNewUser is True exactly when no user
        ' id was passed in.
        Me._isNewUser = Me._userId = Guid.Empty
        If Me._isNewUser Then
            Me.Text = "Свойства пользователя — Новый пользователь"

            Me._userData = New UserDS
            ' The new row is added to the dataset here, so that OK can later read it as User(0) in
            ' both modes.
            Dim userRow As UserDS.UserRow = UserBO.NewContactRow(Me._userData)
            Me._userData.User.AddUserRow(userRow)

            Me.btnChangePassword.Visible = False
            Me.rbtUser.Checked = True
        Else
            Me.LoadData()
            If Me._changePasswordMode Then
                Me.pnlPassword.Visible = True
                Me.btnChangePassword.Visible = False
                Me.txtPassword.Focus()
                Me.txtLogin.Enabled = False
                Me.pnlAccessLevel.Enabled = False
            Else
                Me.pnlPassword.Visible = False
                Me.btnChangePassword.Visible = True
                Me.txtLogin.Select()
            End If
        End If

        Me.btnOK.Enabled = Me.ValidateData
    End Sub

    Private Sub LoadData()
        Me._userData = UserBO.GetById(Me._userId)

        ' Assumes GetById returned at least one row. Only the first row is shown and edited.
        Dim user As UserDS.UserRow = Me._userData.User(0)
        Me.Text = "Свойства пользователя — " & StringDBValue(user, "login", DBTypeEnum.String)

        Me.txtLogin.Text = StringDBValue(user, "login", DBTypeEnum.String)
        ' Only the admin level selects the admin button. Any other stored value, including a
        ' missing one (read as 0), shows as a plain user.
        If IntDBValue(user, "accesslevel", 0) = AccessLevelEnum.admin Then
            Me.rbtAdmin.Checked = True
        Else
            Me.rbtUser.Checked = True
        End If
    End Sub

    Private Function ValidateData() As Boolean
        Dim validator As ValidationContext = New ValidationContext(Me.tipValidation)

        validator.ValidateRequired(Me.txtLogin, -1, False)
        ' The password fields are validated only while the panel is visible. Otherwise they are
        ' ignored.
        If Me.pnlPassword.Visible Then
            validator.ValidateRequired(Me.txtPassword, -1, False)
            validator.ValidateIf(Me.txtPassword2, Me.txtPassword.Text <> Me.txtPassword2.Text, "Введенные вами пароль и подтверждение не совпадают")
        End If

        Return validator.Validated
    End Function


    Private Sub txt_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles txtLogin.TextChanged, txtPassword.TextChanged, txtPassword2.TextChanged, _
        pnlPassword.VisibleChanged
        Me.btnOK.Enabled = Me.ValidateData
    End Sub

    Private Sub OnbtnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Me.Cursor = Cursors.WaitCursor

        Dim login As String = Me.txtLogin.Text.Trim
        Dim bIsLoginExist As Boolean = False
        Try
            Dim ds As UserDS = UserBO.GetByLogin(login)
            ' A match only counts as a duplicate if it belongs to a different id. This lets an
            ' edit keep its own login. For a new user the id is Guid.Empty, so any match counts.
            If ds.User.Count > 0 AndAlso ds.User(0).user_id <> Me._userId Then
                bIsLoginExist = True
            End If
        Catch ex As Exception
            Alert.ShowErrorBox(ex)
            ' Resetting DialogResult to None keeps the dialog from closing, so the user can
            ' correct the input.
            Me.DialogResult = Windows.Forms.DialogResult.None
            Me.Cursor = Cursors.Default
            Exit Sub
        End Try
        If bIsLoginExist Then
            Alert.Warning(Me, "Пользователь с именем '" & login & "' уже существует. Попробуйте другое имя.")
            Me.DialogResult = Windows.Forms.DialogResult.None
            Me.Cursor = Cursors.Default
            Exit Sub
        End If

        Dim user As UserDS.UserRow = _userData.User(0)
        SetDbValue(user, "login", login, DBTypeEnum.String)
        If Me.rbtAdmin.Checked Then
            ' Format "d" writes the enum's numeric value as text.
            SetDbValue(user, "accesslevel", AccessLevelEnum.admin.ToString("d"), DBTypeEnum.String)
        Else
            SetDbValue(user, "accesslevel", AccessLevelEnum.user.ToString("d"), DBTypeEnum.String)
        End If
        ' If the panel was never shown, the stored password hash is left unchanged.
        If Me.pnlPassword.Visible Then
            Dim pswdHash As String = ComputeHashValue(Me.txtPassword.Text)
            SetDbValue(user, "password", pswdHash, DBTypeEnum.String)
        End If
        SetDbValue(user, "manager_id", Util.FormatGuid(WorkspaceState.CurrentManagerId), DBTypeEnum.Guid)

        Try
            If Me._isNewUser Then
                UserBO.Create(Me._userData)
            Else
                UserBO.Update(Me._userData, Nothing)
            End If
        Catch ex As Exception
            Alert.ShowErrorBox(ex)
            Me.DialogResult = Windows.Forms.DialogResult.None
            Me.Cursor = Cursors.Default
            Exit Sub
        End Try

        ' When the edited user is the one currently signed in, the cached title is refreshed to
        ' the new login.
        If user.user_id = WorkspaceState.CurrentUser.Id Then
            WorkspaceState.CachedTitle = user.login
        End If
        Me.Cursor = Cursors.Default
    End Sub

    Private Sub OnbtnChangePassword_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles btnChangePassword.Click
        Me.btnChangePassword.Visible = False
        Me.pnlPassword.Visible = True
        Me.txtPassword.Focus()
    End Sub

End Class
End Namespace
