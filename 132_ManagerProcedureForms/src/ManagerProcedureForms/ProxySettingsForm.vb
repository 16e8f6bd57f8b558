' Edits the proxy settings and checks, off the UI thread, whether the connection works with them.
' Load copies the stored settings into the inputs and starts a check, and every edit of a proxy
' field or switch of mode starts a new one through IsValid(True). VerifyingAccessLink replaces the
' background worker each time and detaches the old handlers, so only the latest check paints the
' status dot and label and decides whether OK is enabled. OK writes the inputs back to Settings
' and saves them; Cancel just closes.
Imports System.ComponentModel
Imports log4net
Imports OBVEVO.Analytics
Imports OBVEVO.Common
Imports OBVEVO.Common.Validation
Imports OBVEVO.UIBase.IconList

Namespace ManagerProcedureForms
Public Class ProxySettingsForm
    Private ReadOnly LOG As ILog = LogManager.GetLogger(GetType(LoginForm))
    Private worker As New BackgroundWorker()
    ''' <summary>
    ''' Result of the latest completed check: True only when the worker raised no error and returned
    ''' True.
    ''' </summary>
    Private statusVerifyingAccessLink As Boolean
    ''' <summary>
    ''' Kept so the next VerifyingAccessLink call can detach these delegates from the worker it
    ''' replaces; on the first call they are Nothing.
    ''' </summary>
    Private doWorkHandler As DoWorkEventHandler
    Private runWorkerCompletedHandler As RunWorkerCompletedEventHandler
    ''' <summary>
    ''' Bitmap currently shown as the status dot; each redraw swaps in a new one and disposes this
    ''' one.
    ''' </summary>
    Private statusDot As Bitmap

    Public Sub New()
        ' Этот вызов является обязательным для конструктора форм Windows.
        InitializeComponent()
        ' Добавьте все процедуры инициализации после вызова InitializeComponent().

        GoogleAnalytics.Instance().SendScreen(Text)
    End Sub


#Region "Properties"

#End Region

    ''' <summary>
    ''' Each text assignment, and the radio change if it changes the value, raises a change handler
    ''' that already starts a check; the explicit call at the end starts one more, and because each
    ''' start detaches the previous worker's handlers, only this last check reports.
    ''' </summary>
    Private Sub Form_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        textBoxProxyServer.Text = Settings.Instance.AProxyServer
        textBoxProxyLogin.Text = Settings.Instance.AProxyLogin
        textBoxProxyPort.Text = Settings.Instance.AProxyPort.ToString()
        textBoxProxyPassword.Text = Settings.Instance.AProxyPassword.ToString()

        rbManualProxy.Checked = Settings.Instance.AUseProxy

        VerifyingAccessLink(True)
        buttonOk.Select()
    End Sub

    Private Sub ButtonOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonOk.Click
        SaveSettings()
        DialogResult = DialogResult.OK
    End Sub

    Private Sub SaveSettings()
        Settings.Instance.AProxyServer = textBoxProxyServer.Text
        Settings.Instance.AProxyLogin = textBoxProxyLogin.Text
        ' CInt turns text such as "3128" into 3128; text that is not a number makes CInt throw
        ' here, after server and login are assigned but before Save runs.
        Settings.Instance.AProxyPort = CInt(textBoxProxyPort.Text)
        Settings.Instance.AProxyPassword = textBoxProxyPassword.Text
        Settings.Instance.AUseProxy = rbManualProxy.Checked

        Settings.Instance.Save()
    End Sub

    ''' <summary>
    ''' With checkConnection True this also restarts the connection check, asking it to enable OK on
    ''' success; the returned value reflects only the port field, so "80" passes and "abc" fails.
    ''' </summary>
    Private Function IsValid(checkConnection As Boolean) As Boolean

        Dim validation = New ValidationContext(tipValidation)
        Dim result As Boolean = True

        If (checkConnection) Then
            VerifyingAccessLink(result)
        End If

        ' The bounds are the whole Integer range, so any value that parses as an Integer, negative
        ' included, passes.
        validation.ValidateInteger(textBoxProxyPort, Integer.MinValue, Integer.MaxValue)

        result = validation.Validated

        return result
    End Function

    Private Sub VerifyingAccessLink(_enableOkOnSuccess As Boolean)
        'Начальная проверка соединения до сервера

        worker.WorkerSupportsCancellation = True

        ' Detaching before replacing means a check still running on the old worker can no longer
        ' touch the label, dot or OK when it finishes.
        RemoveHandler worker.DoWork, doWorkHandler
        RemoveHandler worker.RunWorkerCompleted, runWorkerCompletedHandler

        worker.CancelAsync()
        worker.Dispose()

        worker = New System.ComponentModel.BackgroundWorker()

        ' With a manual proxy, OK stays off until this check completes; in no-proxy mode it keeps
        ' its current state.
        If rbManualProxy.Checked = True Then
            buttonOk.Enabled = False
        End If

        serverVerificationStarted()
        ' The password is not trimmed, so its spaces are kept.
        Dim useProxy As Boolean = rbManualProxy.Checked
        ' Values are copied into locals here because DoWork runs on a pool thread, where the
        ' controls must not be read.
        Dim proxyServer As String = textBoxProxyServer.Text.Trim()
        Dim proxyPort As String = textBoxProxyPort.Text.Trim()
        Dim proxyLogin As String = textBoxProxyLogin.Text.Trim()
        Dim proxyPassword As String = textBoxProxyPassword.Text

        doWorkHandler = Sub(sender As Object, e As DoWorkEventArgs)
                            ' The result is the only channel from DoWork to the completion
                            ' handler.
                            e.Result = Settings.VerifyingAccessLink(useProxy,
                                                                    proxyServer,
                                                                    proxyPort,
                                                                    proxyLogin,
                                                                    proxyPassword,
                                                                    "")
                        End Sub
        AddHandler worker.DoWork, doWorkHandler

        ' A failed check always disables OK; a passed one enables it only when the captured
        ' argument is True and the port is valid.
        runWorkerCompletedHandler = Sub(sender As Object, e As RunWorkerCompletedEventArgs)
                                        ' AndAlso keeps e.Result from being read when e.Error is
                                        ' set, since reading it in that case throws.
                                        statusVerifyingAccessLink = e.Error Is Nothing AndAlso CBool(e.Result)
                                        If statusVerifyingAccessLink = False Then
                                            VerificationFailed()
                                            buttonOk.Enabled = False
                                        Else
                                            verificationPassed()
                                            ' IsValid(False) re-checks the port without starting
                                            ' another check, which would otherwise restart the
                                            ' worker from its own completion.
                                            buttonOk.Enabled = _enableOkOnSuccess AndAlso IsValid(False)
                                        End If
                                    End Sub
        AddHandler worker.RunWorkerCompleted, runWorkerCompletedHandler


        worker.RunWorkerAsync()
    End Sub

    ''' <summary>
    ''' One handler for all four proxy fields: each change restarts the check, and OK is set at once
    ''' from the port validity, before that check completes.
    ''' </summary>
    Private Sub TextBoxProxyServer_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles textBoxProxyServer.TextChanged, textBoxProxyPassword.TextChanged, textBoxProxyLogin.TextChanged, textBoxProxyPort.TextChanged
        buttonOk.Enabled = IsValid(True)
    End Sub

    Private Sub TextBoxProxy_ValidateOnly(ByVal sender As System.Object, ByVal e As System.EventArgs)
        buttonOk.Enabled = IsValid(False)
    End Sub

    Private Sub ButtonCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonCancel.Click
        DialogResult = DialogResult.Cancel
    End Sub

    Private Sub serverInteractionStarted()
        labelLoad.Text = "Ожидайте ответа от сервера"
        pictureBoxLoad.Image = GetImage("LoadBarMini.gif")
    End Sub

    ''' <summary>
    ''' Shows the error with its exception, then restarts the check and sets OK from the port
    ''' validity.
    ''' </summary>
    Private Sub serverVerificationFailed(ex As Exception)
        Alert.Error("Нет соединения с сервером, проверьте сетевое соединение", ex, Nothing)
        ' При ошибке проверки возвращаем возможность сохранить или выйти из окна
        buttonOk.Enabled = IsValid(True)
    End Sub

    Private Sub VerificationFailed()
        ' The new bitmap is assigned before the old one is disposed, so the picture box never
        ' holds a disposed image.
        Dim previousDot As Bitmap = statusDot
        statusDot = New Bitmap(pictureBoxLoad.ClientSize.Width, pictureBoxLoad.ClientSize.Height)
        pictureBoxLoad.Image = statusDot
        If previousDot IsNot Nothing Then previousDot.Dispose()
        ' Drawing goes into statusDot through pictureBoxLoad.Image; the ellipse spans the whole
        ' client area, so a 16x16 box gets a 16x16 disc.
        Using g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(pictureBoxLoad.Image), brush As New SolidBrush(Color.Red)
            g.PixelOffsetMode = Drawing2D.PixelOffsetMode.HighQuality
            g.FillEllipse(brush, 0, 0, pictureBoxLoad.ClientSize.Width, pictureBoxLoad.ClientSize.Height)
        End Using
        labelLoad.Text = "Нет соединения с интернетом"
    End Sub

    ''' <summary>
    ''' Same swap-and-dispose sequence as VerificationFailed, drawing a green dot and the success
    ''' text.
    ''' </summary>
    Private Sub verificationPassed()

        Dim previousDot As Bitmap = statusDot
        statusDot = New Bitmap(pictureBoxLoad.ClientSize.Width, pictureBoxLoad.ClientSize.Height)
        pictureBoxLoad.Image = statusDot
        If previousDot IsNot Nothing Then previousDot.Dispose()
        Using g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(pictureBoxLoad.Image), brush As New SolidBrush(Color.LimeGreen)
            g.PixelOffsetMode = Drawing2D.PixelOffsetMode.HighQuality
            g.FillEllipse(brush, 0, 0, pictureBoxLoad.ClientSize.Width, pictureBoxLoad.ClientSize.Height)
        End Using
        labelLoad.Text = "Есть соединение с интернетом"
    End Sub

    Private Sub serverVerificationStarted()
        pictureBoxLoad.Image = GetImage("LoadBarMini.gif")
        labelLoad.Text = "Идёт проверка соединения с интернетом"
    End Sub

    Private Sub RbManualProxy_CheckChanged(sender As Object, e As EventArgs) _
        Handles rbManualProxy.CheckedChanged
        If rbManualProxy.Checked Then
            EnableProxyInput(True)
        End If
    End Sub
    ''' <summary>
    ''' Unchecking a radio button also raises CheckedChanged, so each handler acts only for the
    ''' button that became checked.
    ''' </summary>
    Private Sub RbNoProxy_CheckChanged(sender As Object, e As EventArgs) _
        Handles rbNoProxy.CheckedChanged
        If rbNoProxy.Checked Then
            EnableProxyInput(False)
        End If
    End Sub

    ''' <summary>
    ''' The result of IsValid(True) is dropped: the call restarts the check for the new mode and
    ''' refreshes the port validation, and OK is set later by the completion handler.
    ''' </summary>
    Private Sub EnableProxyInput(fEnable As Boolean)
        textBoxProxyServer.Enabled = fEnable
        textBoxProxyPort.Enabled = fEnable
        textBoxProxyLogin.Enabled = fEnable
        textBoxProxyPassword.Enabled = fEnable
        IsValid(True)
    End Sub
End Class
End Namespace
