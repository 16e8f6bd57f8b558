Imports log4net
Imports OBVEVO.Common
Imports OBVEVO.Common.Validation
Imports OBVEVO.Analytics
Imports System.ComponentModel
Namespace CreditorClaims
Public Class ProxySettingsForm

    ''' <summary>
    ''' Log4net logger.
    ''' </summary>
    Private ReadOnly _log As ILog = LogManager.GetLogger(GetType(AuthorizationForm))
    Private worker As BackgroundWorker = New BackgroundWorker()
    ''' <summary>
    ''' Обработчик выполнения проверки соединения.
    ''' </summary>
    ''' <remarks></remarks>
    Private m_doWork As DoWorkEventHandler

    ''' <summary>
    ''' Обработчик завершения проверки соединения.
    ''' </summary>
    ''' <remarks></remarks>
    Private m_runWorkerCompleted As RunWorkerCompletedEventHandler

    Private CheckOk As Boolean
    Private statusDot As Bitmap

    Sub New()
        InitializeComponent()

        ' Me.Text is only assigned inside InitializeComponent, so this call must stay after it to
        ' report the dialog's title.
        GoogleAnalytics.Instance.SendScreen(Me.Text)
    End Sub

    ''' <summary>
    ''' загрузка формы
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub FormProxySettings_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Me.textBoxProxyServer.Text = Settings.Instance.AProxyServer 'ProxyServer
        Me.textBoxProxyLogin.Text = Settings.Instance.AProxyLogin 'ProxyLogin
        Me.textBoxProxyPort.Text = Settings.Instance.AProxyPort.ToString() 'ProxyPort
        Me.textBoxProxyPassword.Text = Settings.Instance.AProxyPassword.ToString() 'ProxyPassword
        ' If this changes the selection, CheckedChanged fires and ShowUseProxyControls starts a
        ' connection check of its own.
        Me.rbManualProxy.Checked = Settings.Instance.AUseProxy
        ' Runs after the fields are filled because the check reads the proxy values straight from
        ' the text boxes.
        Me.TestProxy(True)
        Me.buttonOk.Select()
    End Sub

    ''' <summary>
    ''' Сохранение настроек
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub save()
        Settings.Instance.AProxyServer = Me.textBoxProxyServer.Text
        Settings.Instance.AProxyLogin = Me.textBoxProxyLogin.Text
        ' CType throws InvalidCastException on text that is not a whole number in Integer range,
        ' so the port box must hold valid digits before this runs.
        Settings.Instance.AProxyPort = CType(Me.textBoxProxyPort.Text, Integer)
        Settings.Instance.AProxyPassword = Me.textBoxProxyPassword.Text
        Settings.Instance.AUseProxy = Me.rbManualProxy.Checked
        Settings.Instance.Save()
    End Sub

    ''' <summary>
    ''' Проверка введённых настроек на валидность
    ''' </summary>
    ''' <param name="validationProxy">Если true, то проверяется соединение через proxy-сервер.</param>
    ''' <returns>Возвращает true, если проверка прошла успешно.</returns>
    ''' <remarks></remarks>
    Private Function ValidateInput(validationProxy As Boolean) As Boolean
        Dim context As New ValidationContext(tipValidation)
        Dim success As Boolean = True

        If validationProxy Then
            ' success is still True here, so this always starts a check that enables OK if the
            ' connection succeeds.
            Call TestProxy(success)
        End If

        'Порт
        context.ValidateInteger(textBoxProxyPort, 0, 65535)
        ' Only the port check decides the return value; the connection result arrives later
        ' through the completion handler.
        success = context.Validated

        Return success
    End Function

    ''' <summary>
    ''' Проверка доступности сервера
    ''' </summary>
    ''' <param name="VPN">Разрешить кнопку "OK" при наличии соединения</param>
    Private Sub TestProxy(VPN As Boolean)
        worker.WorkerSupportsCancellation = True
        ' Detaching the handlers from the old worker means a check still running on it can no
        ' longer update the indicator or the OK button.
        RemoveHandler worker.DoWork, m_doWork
        RemoveHandler worker.RunWorkerCompleted, m_runWorkerCompleted
        worker.CancelAsync()
        worker.Dispose()
        ' A fresh worker is needed because RunWorkerAsync throws InvalidOperationException while
        ' the same worker is still busy.
        worker = New BackgroundWorker()

        ' Copied into a local so the completion handler uses this call's flag, not the flag from a
        ' later check.
        Dim OkEnabledOnSuccess As Boolean = VPN
        'добавление обработчика в поток
        m_doWork = AddressOf Me.WorkMethod
        AddHandler worker.DoWork, m_doWork

        'добавление обработчика завершения потока
        m_runWorkerCompleted = Sub(sender As Object, e As RunWorkerCompletedEventArgs)
                                   ' CheckOk comes from WorkMethod's result. A failed check
                                   ' always disables OK; a successful one enables it only when
                                   ' VPN was True and the port is valid.
                                   CheckOk = e.Error Is Nothing AndAlso CBool(e.Result)
                                   If CheckOk = False Then
                                       Me.NoConnection()
                                       Me.buttonOk.Enabled = False
                                   Else
                                       Me.Access()
                                       Me.buttonOk.Enabled = OkEnabledOnSuccess AndAlso ValidateInput(False)
                                   End If
                               End Sub
        AddHandler worker.RunWorkerCompleted, m_runWorkerCompleted
        If (rbManualProxy.Checked) Then
            buttonOk.Enabled = False
        End If
        Me.Thread()
        ' The password is passed untrimmed because leading or trailing spaces may be part of it.
        worker.RunWorkerAsync(Tuple.Create(rbManualProxy.Checked, textBoxProxyServer.Text.Trim(), textBoxProxyPort.Text.Trim(), textBoxProxyLogin.Text.Trim(), textBoxProxyPassword.Text))
    End Sub

    ''' <summary>
    ''' Переопределение параметров отображения объекта при ожидании ответа
    ''' </summary>
    ''' <remarks>Цвет, текст и прочее</remarks>
    Private Sub Proxy()
        labelLoad.Text = "Ожидайте ответа от сервера"
        pictureBoxLoad.Image = OBVEVO.UIBase.IconList.GetImage("LoadBarMini.gif")
    End Sub

    ''' <summary>
    ''' При отсутствии соединения
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub NoConnectError(ex As Exception)
        Alert.Error("Нет соединения с сервером, проверьте сетевое соединение", ex)
        Me.buttonOk.Enabled = ValidateInput(True)
    End Sub

    ''' <summary>
    ''' Переопределение параметров отображения объекта при отсутствии соединения
    ''' </summary>
    ''' <remarks>Цвет, текст и прочее.</remarks>
    Private Sub NoConnection()
        ' A new bitmap the size of the 10x10 box is drawn on each time, so the ellipse fills the
        ' whole indicator.
        Dim previousDot As Bitmap = statusDot
        statusDot = New Bitmap(pictureBoxLoad.ClientSize.Width, pictureBoxLoad.ClientSize.Height)
        pictureBoxLoad.Image = statusDot
        If previousDot IsNot Nothing Then previousDot.Dispose()
        Using canvas As Graphics = Graphics.FromImage(pictureBoxLoad.Image), brush As New SolidBrush(Color.Red)
            canvas.PixelOffsetMode = Drawing2D.PixelOffsetMode.HighQuality
            canvas.FillEllipse(brush, 0, 0, pictureBoxLoad.ClientSize.Width, pictureBoxLoad.ClientSize.Height)
        End Using
        labelLoad.Text = "Нет соединения с интернетом"
    End Sub

    ''' <summary>
    ''' Переопределение параметров отображения объекта при наличии соединения
    ''' </summary>
    ''' <remarks>Цвет, текст и прочее</remarks>
    Private Sub Access()
        Dim previousDot As Bitmap = statusDot
        statusDot = New Bitmap(pictureBoxLoad.ClientSize.Width, pictureBoxLoad.ClientSize.Height)
        pictureBoxLoad.Image = statusDot
        If previousDot IsNot Nothing Then previousDot.Dispose()
        Using canvas As Graphics = Graphics.FromImage(pictureBoxLoad.Image), brush As New SolidBrush(Color.LimeGreen)
            canvas.PixelOffsetMode = Drawing2D.PixelOffsetMode.HighQuality
            canvas.FillEllipse(brush, 0, 0, pictureBoxLoad.ClientSize.Width, pictureBoxLoad.ClientSize.Height)
        End Using
        labelLoad.Text = "Есть соединение с интернетом"
    End Sub

    ''' <summary>
    ''' Переопределение параметров отображения объекта при потоке.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Thread()
        pictureBoxLoad.Image = OBVEVO.UIBase.IconList.GetImage("LoadBarMini.gif")
        labelLoad.Text = "Идёт проверка соединения с интернетом"
    End Sub

    ''' <summary>
    ''' Обработчик события изменения radioManual
    ''' </summary>
    ''' <param name="sender">Кнопка, вызвавшая событие</param>
    ''' <param name="e">Параметры события</param>
    ''' <remarks></remarks>
    Private Sub RadioButtonManual_CheckedChanged(sender As Object, e As EventArgs) Handles rbManualProxy.CheckedChanged
        ' CheckedChanged fires on both the button being cleared and the one being set, so only the
        ' one being set acts.
        If rbManualProxy.Checked Then
            ShowUseProxyControls(True)
        End If
    End Sub

    ''' <summary>
    ''' Обработчик события изменения radioNoProxy
    ''' </summary>
    ''' <param name="sender">Кнопка, вызвавшая событие</param>
    ''' <param name="e">Параметры события</param>
    ''' <remarks></remarks>
    Private Sub RadioButtonNoProxy_CheckedChanged(sender As Object, e As EventArgs) Handles rbNoProxy.CheckedChanged
        If rbNoProxy.Checked Then
            ShowUseProxyControls(False)
        End If
    End Sub

    ''' <summary>
    ''' Обработчик нажатия на кнопку "OK".
    ''' </summary>
    ''' <param name="sender">Кнопка, вызвавшая событие.</param>
    ''' <param name="e">Параметры события.</param>
    ''' <remarks></remarks>
    Private Sub buttonOk_Click(sender As Object, e As EventArgs) Handles buttonOk.Click
        Me.save()
        DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

    ''' <summary>
    ''' Обработчик событий изменения значений текстовых полей.
    ''' </summary>
    ''' <param name="sender">Поле, вызвавшее событие</param>
    ''' <param name="e">Параметры события</param>
    ''' <remarks></remarks>
    Private Sub textBoxProxy_TextChanged(sender As Object, e As EventArgs) _
        Handles textBoxProxyServer.TextChanged, textBoxProxyLogin.TextChanged, textBoxProxyPort.TextChanged, textBoxProxyPassword.TextChanged
        ' Every edit starts a new connection check, replacing the worker of the previous check.
        buttonOk.Enabled = ValidateInput(True)
    End Sub

    ''' <summary>
    ''' Проверка полей без проверки соединения.
    ''' </summary>
    ''' <param name="sender">Объект, вызвавший событие</param>
    ''' <param name="e">Параметры события</param>
    ''' <remarks></remarks>
    Private Sub ValidateFields(sender As Object, e As EventArgs)
        buttonOk.Enabled = ValidateInput(False)
    End Sub

    ''' <summary>
    ''' Обработчик нажатия кнопки buttonCancel
    ''' </summary>
    ''' <param name="sender">Кнопка, вызвавшая событие</param>
    ''' <param name="e">Параметры события</param>
    ''' <remarks></remarks>
    Private Sub buttonCancel_Click(sender As Object, e As EventArgs) Handles buttonCancel.Click
        DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' Метод управления доступностью параметров прокси
    ''' </summary>
    ''' <param name="show">Логическое значение доступности объектов</param>
    ''' <remarks></remarks>
    Private Sub ShowUseProxyControls(show As Boolean)
        textBoxProxyServer.Enabled = show
        textBoxProxyPort.Enabled = show
        textBoxProxyLogin.Enabled = show
        textBoxProxyPassword.Enabled = show
        ' The result is not used; the call starts a connection check and shows the port tooltip
        ' for the new mode.
        Me.ValidateInput(True)
    End Sub

    ''' <summary>
    ''' Рабочий метод worker
    ''' </summary>
    ''' <param name="sender">Worker</param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub WorkMethod(sender As Object, e As DoWorkEventArgs)
        Dim proxy = DirectCast(e.Argument, Tuple(Of Boolean, String, String, String, String))
        e.Result = Settings.VerifyingAccessLink(proxy.Item1, proxy.Item2, proxy.Item3, proxy.Item4, proxy.Item5, "")
    End Sub

End Class
End Namespace
