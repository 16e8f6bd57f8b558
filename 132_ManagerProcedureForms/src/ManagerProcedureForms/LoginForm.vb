' Edits and stores login, contract and proxy settings in a dialog, and shows whether the network
' is reachable through the chosen proxy. On load and on every proxy edit, RefreshVerify starts a
' fresh BackgroundWorker that runs CheckConnection. CheckConnection writes _hasConnection, which
' the completion handler then reads to draw a red or green marker and set the OK button. Field
' edits recompute the OK button through VerifyFields. Proxy toggling resizes the form and shows or
' hides the proxy controls.
#Region "Imports"

Imports System.ComponentModel
Imports System.Drawing.Drawing2D

Imports log4net
Imports OBVEVO.Common
Imports OBVEVO.Common.Validation
Imports OBVEVO.Analytics
Imports OBVEVO.UIBase

#End Region

Namespace ManagerProcedureForms
Public Class LoginForm

    Private ReadOnly Logger As ILog = LogManager.GetLogger(GetType(LoginForm))

    Private ReadOnly _licenseInfo As LicenseInfo
    ''' <summary>
    ''' Decides whether the OK button closes the dialog: only a value of zero sets DialogResult.OK.
    ''' </summary>
    Private ReadOnly _keyChoice As KeyChoice
    Private ReadOnly _parameter As String

#Region "Ctor"

    ''' <summary>
    ''' The analytics call sends the form's Text, which InitializeComponent sets, so it must come
    ''' after that call; info defaults to Nothing.
    ''' </summary>
    Public Sub New(choice As KeyChoice, parameter As String, Optional info As LicenseInfo = Nothing)

        ' Этот вызов является обязательным для конструктора форм Windows Forms.
        InitializeComponent()

        _licenseInfo = info
        _keyChoice = choice
        _parameter = parameter
        Call GoogleAnalytics.Instance.SendScreen(Text)

        ' Добавьте все инициализирующие действия после вызова InitializeComponent().

    End Sub

#End Region

    Private Sub LoadSettings(sender As Object, e As EventArgs) Handles MyBase.Load
        ''' <summary>
        ''' Метод, вызываемый при загрузке формы. Загружает сохраненные
        ''' настройки в контролы формы
        ''' </summary>

        If checkBoxEnableProxy.Checked Then
            ' This runs before the saved proxy flag is loaded, so it reads the designer's checkbox
            ' state; loading the flag later raises CheckedChanged, which sizes the form again.
            Size = MinimumSize
        End If
        textBoxLogin.Text = Settings.Instance.ADordadorLogin
        textBoxPassword.Text = Settings.Instance.ADordadorPassword
        ' The contract checkbox starts checked only when the saved login equals the saved
        ' contract, meaning the contract is mirrored from the login.
        If textBoxLogin.Text <> Settings.Instance.ADordadorContract Then
            checkBoxContract.Checked = False
        Else
            checkBoxContract.Checked = True
        End If

        textBoxContract.Text = Settings.Instance.ADordadorContract

        textBoxProxyServer.Text = Settings.Instance.AProxyServer
        textBoxProxyLogin.Text = Settings.Instance.AProxyLogin
        textBoxProxyPort.Text = Settings.Instance.AProxyPort.ToString
        textBoxProxyPassword.Text = Settings.Instance.AProxyPassword.ToString
        checkBoxEnableProxy.Checked = Settings.Instance.AUseProxy

        ' Passing True starts the connection check so that only the connection result decides the
        ' OK button at startup.
        RefreshVerify(True)

        buttonOk.Select()
    End Sub

    Private Sub SaveSettings(sender As Object, e As EventArgs) Handles buttonOk.Click
        ''' <summary>
        ''' Обработчик нажатия на кнопку Сохранить
        ''' </summary>

        Call SaveSettings()
        ' For any other choice the settings are still saved but the dialog stays open.
        If _keyChoice = 0 Then
            DialogResult = DialogResult.OK
        End If
    End Sub

    Private Sub SaveSettings()
        ''' <summary>
        ''' Сохарняет настройки с формы в реестре
        ''' </summary>

            Settings.Instance.ADordadorContract = textBoxContract.Text
            Settings.Instance.ADordadorLogin = textBoxLogin.Text
            Settings.Instance.ADordadorPassword = textBoxPassword.Text
            Settings.Instance.AProxyServer = textBoxProxyServer.Text
            Settings.Instance.AProxyLogin = textBoxProxyLogin.Text
            Dim proxyPort As Integer = 0
            ' TryParse leaves proxyPort at 0 on failure, so "8080" stores 8080 while "abc" or an
            ' empty box stores 0.
            Call Integer.TryParse(textBoxProxyPort.Text, proxyPort)
            Settings.Instance.AProxyPort = proxyPort
            Settings.Instance.AProxyPassword = textBoxProxyPassword.Text

            Settings.Instance.AUseProxy = checkBoxEnableProxy.Checked

    End Sub

    Private Function VerifyFields(refresh As Boolean) As Boolean
        ''' <summary>
        ''' Проверка формы на заполненность полей
        ''' </summary>
        Dim validation As New ValidationContext(tipValidation)
        Dim isValid As Boolean = True

        ' A single empty login, contract or password field marks the form as incomplete; this
        ' result is used only for the connection re-check below.
        If String.IsNullOrEmpty(textBoxLogin.Text) OrElse String.IsNullOrEmpty(textBoxContract.Text) OrElse String.IsNullOrEmpty(textBoxPassword.Text) Then isValid = False

        If refresh Then
            ' With refresh set, a new connection check starts, and its completion enables OK only
            ' when the fields are complete and the network is reachable.
            RefreshVerify(isValid)
        End If

        validation.ValidateInteger(textBoxProxyPort, Integer.MinValue, Integer.MaxValue)

        ' The returned value is replaced by the port validation result, so the caller's OK state
        ' here depends on the port check alone.
        isValid = validation.Validated
        Return isValid
    End Function

    Private Sub RefreshVerify(enableOk As Boolean)

        ' Configure the BackgroundWorker.
        _checkWorker.WorkerSupportsCancellation = True

        ' The old handlers are detached by the stored delegates before the worker is disposed and
        ' replaced, so a new check never runs both the old and the new completion handlers.
        RemoveHandler _checkWorker.DoWork, _doWorkHandler
        RemoveHandler _checkWorker.RunWorkerCompleted, _completedHandler
        _checkWorker.Dispose()
        _checkWorker = New BackgroundWorker
        _doWorkHandler = AddressOf CheckConnection
        AddHandler _checkWorker.DoWork, _doWorkHandler
        ' The lambda captures enableOk, so each check applies the field state that was current
        ' when it started.
        _completedHandler = Sub(sender As Object, args As RunWorkerCompletedEventArgs)
                                If Not _hasConnection Then
                                    SetNoConnectionState()
                                    buttonOk.Enabled = False
                                    Return
                                End If
                                SetHasConnectionState()
                                buttonOk.Enabled = enableOk
                            End Sub
        AddHandler _checkWorker.RunWorkerCompleted, _completedHandler
        _checkWorker.RunWorkerAsync()

    End Sub

    ''' <summary>
    ''' Every proxy edit restarts the connection check, because RefreshVerify replaces the worker
    ''' each time.
    ''' </summary>
    Private Sub VerifyFieldsAndSetState(sender As Object, e As EventArgs) Handles checkBoxEnableProxy.CheckedChanged, textBoxProxyServer.TextChanged, textBoxProxyLogin.TextChanged, textBoxProxyPort.TextChanged, textBoxProxyPassword.TextChanged
        ''' <summary>
        ''' Проверяет форму на заполненность полей настроек прокси.
        ''' Задает состояние контролов в зависимости от результата
        ''' проверки
        ''' </summary>

        buttonOk.Enabled = VerifyFields(True)

        SetProxySettingsControlsVisible(checkBoxEnableProxy.Checked)
    End Sub

    ''' <summary>
    ''' Handles edits to login, contract, password and the contract checkbox without starting a new
    ''' connection check.
    ''' </summary>
    Private Sub textBoxLogin_TextChanged(ByVal sender As System.Object, _
       ByVal e As System.EventArgs) _
       Handles textBoxLogin.TextChanged, textBoxContract.TextChanged, _
       textBoxPassword.TextChanged, checkBoxContract.CheckedChanged

        '''<summary>
        '''Обработка изменения состояния формы
        '''</summary>

        buttonOk.Enabled = VerifyFields(False)

        If checkBoxContract.Checked Then
            textBoxContract.Text = textBoxLogin.Text
        End If

        ' While the checkbox is checked, the contract box is read-only and copies the login on
        ' each change.
        textBoxContract.ReadOnly = checkBoxContract.Checked
        If checkBoxContract.Checked Then
            textBoxContract.Text = textBoxLogin.Text
        End If
    End Sub

    Private Sub buttonCancel_Click(ByVal sender As System.Object, _
      ByVal e As System.EventArgs) _
      Handles buttonCancel.Click

        '''<summary>
        '''Установка состояния DigalogResult при нажатии кнопки Отмена
        '''</summary>

        DialogResult = DialogResult.Cancel
    End Sub

    Private Sub SetStateChecking()
        labelLoad.Text = "Ожидайте ответа от сервера"
        pictureBoxLoad.Image = IconList.GetImage("LoadBarMini.gif")
    End Sub

    ''' <summary>
    ''' After the error alert, the fields are checked again and a new connection check starts.
    ''' </summary>
    Private Sub SetNoConnectionError(ex As Exception)
        Alert.Error("Нет соединения с сервером, проверьте сетевое соединение", ex, Nothing)
        buttonOk.Enabled = VerifyFields(True)
    End Sub

    Private Sub linkLabel_DORDADOR_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles linkLabelDordador.LinkClicked
        ' Opens the linked slice of the label text, chosen by LinkArea start and length, with a
        ' scheme prefix added in front.
        Process.Start("http:\\" & linkLabelDordador.Text.Substring(linkLabelDordador.LinkArea.Start, linkLabelDordador.LinkArea.Length))
    End Sub

    Private Sub SetProxySettingsControlsVisible(visible As Boolean)
        ''' <summary>
        ''' Задает состояние контролов настройки прокси сервера в зависимости
        ''' от состояния переключателя настроек
        ''' </summary>

        Call SetBox(visible)
        textBoxProxyServer.Visible = visible
        textBoxProxyLogin.Visible = visible
        textBoxProxyPort.Visible = visible
        textBoxProxyPassword.Visible = visible
        labelProxyServer.Visible = visible
        labelProxyLogin.Visible = visible
        labelProxyPasssword.Visible = visible
        labelProxyPort.Visible = visible
    End Sub

    ''' <summary>
    ''' The form has two sizes: MaximumSize with the proxy fields shown and MinimumSize without
    ''' them.
    ''' </summary>
    Private Sub SetBox(expanded As Boolean)
        If expanded Then
            Size = MaximumSize
        Else
            Size = MinimumSize
        End If
        ' Buttons sit 48 pixels plus their own height above the bottom edge; for a height of 300
        ' and a button height of 23 the Y position is 229.
        buttonCancel.Location = New Point(buttonCancel.Location.X, Size.Height - 48 - buttonCancel.Size.Height)
        buttonOk.Location = New Point(buttonOk.Location.X, Size.Height - 48 - buttonOk.Size.Height)
    End Sub

    Private Sub SetNoConnectionState()
        ' A fresh bitmap matching the picture box's client area is filled with a red ellipse as
        ' the no-connection marker.
        pictureBoxLoad.Image = New Bitmap(pictureBoxLoad.ClientSize.Width, pictureBoxLoad.ClientSize.Height)
        Dim g = Graphics.FromImage(pictureBoxLoad.Image)
        g.PixelOffsetMode = PixelOffsetMode.HighQuality
        g.FillEllipse(New SolidBrush(Color.Red), 0, 0, _
           pictureBoxLoad.ClientSize.Width, pictureBoxLoad.ClientSize.Height)
        labelLoad.Text = "Нет соединения с интернетом"
    End Sub

    Private Sub SetHasConnectionState()
        ' Same drawing as the no-connection state, but with a green ellipse and the connected
        ' text.
        pictureBoxLoad.Image = New Bitmap(pictureBoxLoad.ClientSize.Width, pictureBoxLoad.ClientSize.Height)
        Dim g = Graphics.FromImage(pictureBoxLoad.Image)
        g.PixelOffsetMode = PixelOffsetMode.HighQuality
        g.FillEllipse(New SolidBrush(Color.LimeGreen), 0, 0, _
           pictureBoxLoad.ClientSize.Width, pictureBoxLoad.ClientSize.Height)
        labelLoad.Text = "Есть соединение с интернетом"
    End Sub

    Private Sub SetCheckingConnectionState()
        pictureBoxLoad.Image = IconList.GetImage("LoadBarMini.gif")
        labelLoad.Text = "Идёт проверка соединения с интернетом"
    End Sub

    Private Sub labelPassword_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles linkRecover.LinkClicked
        ' Opens the password recovery page in the system's default handler.
        System.Diagnostics.Process.Start("https://dordador.ru/recover/")
    End Sub

#Region "Проверка связи"

    ''' <summary>
    ''' Задание переменной состояния работы программы
    ''' </summary>
    Private _hasConnection As Boolean

    ''' <summary>
    ''' Поток проверки доступности интернета
    ''' </summary>
    Private _checkWorker As New BackgroundWorker
    ''' <summary>
    ''' The delegates are kept in fields so RemoveHandler can detach exactly the instances that
    ''' RefreshVerify attached.
    ''' </summary>
    Private _doWorkHandler As DoWorkEventHandler
    Private _completedHandler As RunWorkerCompletedEventHandler

    ''' <summary>
    ''' Формируем прокси на основании настроек формы
    ''' и проверяем соединение на доступность
    ''' </summary>
    Private Sub CheckConnection(sender As Object, e As DoWorkEventArgs)
        ' During a proxy check OK stays disabled until the completion handler sets it again.
        If checkBoxEnableProxy.Checked Then
            buttonOk.Enabled = False
        End If
        SetCheckingConnectionState()
        ' Runs on the worker; the proxy server, port and login are trimmed but the password is
        ' passed as typed. The result is stored for the completion handler, which .NET raises only
        ' after DoWork returns.
        _hasConnection = Settings.VerifyingAccessLink(checkBoxEnableProxy.Checked, textBoxProxyServer.Text.Trim(), _
            textBoxProxyPort.Text.Trim(), textBoxProxyLogin.Text.Trim(), _
            textBoxProxyPassword.Text, "")

    End Sub

#End Region
End Class
End Namespace
