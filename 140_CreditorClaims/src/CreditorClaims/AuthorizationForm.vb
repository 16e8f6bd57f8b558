' Shows a dialog for entering an account login, password and contract, plus optional proxy
' settings. It fills the boxes from Settings.Instance on load and writes them back when OK is
' pressed. Loading and every change to a proxy box start a fresh BackgroundWorker, which calls
' Settings.VerifyingAccessLink off the UI thread with a tuple of the proxy values. The worker's
' completion handler paints a green or red circle in pictureBoxLoad and decides whether OK is
' enabled. Only the most recently started worker reports back, because VerifyingLink detaches the
' handlers from the previous worker before creating a new one.
Imports OBVEVO.Common
Imports OBVEVO.Common.Validation
Imports OBVEVO.Analytics
Imports OBVEVO.UIBase

Namespace CreditorClaims
''' <summary>
''' The form owns the current BackgroundWorker and m_indicatorBitmap; each is replaced rather than
''' reused, and the previous instance is disposed at that point.
''' </summary>
Public Class AuthorizationForm

  ''' <summary>
  ''' Логгер
  ''' </summary>
  Private ReadOnly _log As log4net.ILog = log4net.LogManager.GetLogger(GetType(AuthorizationForm))

#Region "Fields"


  ''' <summary>
  ''' Сведения о лицензии
  ''' </summary>
  Private ReadOnly _sum As LicenseInfo

  ''' <summary>
  ''' Вариант взаимодействия с Интернетом
  ''' </summary>
  Private ReadOnly _variantProxy As KeyChoice

  ''' <summary>
  ''' Строка подключения к серверу данных
  ''' </summary>
  Private ReadOnly _connectionData As String

  ''' <summary>
  ''' Фоновый Процесс проверки соединения
  ''' </summary>
  Private m_BackgroundWorker As System.ComponentModel.BackgroundWorker = New System.ComponentModel.BackgroundWorker()

  ''' <summary>
  ''' Результат проверки соединения cо Интернетом
  ''' </summary>
  Private m_isAccessLink As Boolean

  ''' <summary>
  ''' Обработчик фонового процесса проверки связи
  ''' </summary>
  Private m_DoWorkHandler As System.ComponentModel.DoWorkEventHandler

  ''' <summary>
  ''' Обработчик результата проверки связи
  ''' </summary>
  Private m_RunWorkerCompletedHandler As System.ComponentModel.RunWorkerCompletedEventHandler

  ''' <summary>
  ''' Изображение индикатора результата проверки связи
  ''' </summary>
  Private m_indicatorBitmap As Bitmap

#End Region

#Region "Constructor"


  ''' <summary>
  ''' Конструктор
  ''' </summary>
  ''' <param name="connectionData">Строка подключения к серверу данных</param>
  Public Sub New(variantProxy As KeyChoice, connectionData As String, Optional Sum As LicenseInfo = Nothing)
    Me.InitializeComponent()
    _sum = Sum
    _variantProxy = variantProxy
    _connectionData = connectionData

    ' Sends one screen view per construction, named by the form caption that InitializeComponent
    ' has just set, so this has to follow that call.
    Dim ga = GoogleAnalytics.Instance()
    ga.SendScreen(Me.Text)

  End Sub

#End Region

#Region "Form Methods"

  Private Sub AuthorizationForm_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
    If checkBoxEnableProxy.Checked Then
      ' Runs while the checkbox still holds its designer state, before the stored settings are
      ' loaded below.
      Me.Size = MinimumSize
    End If
    ' Each assignment below raises TextChanged or CheckedChanged handlers, so validation already
    ' runs during loading, and each changed proxy box starts a connection check that the next one
    ' replaces.
    textBoxLogin.Text = Settings.Instance.ADordadorLogin
    textBoxPassword.Text = Settings.Instance.ADordadorPassword
    ' The contract checkbox starts ticked when the stored login equals the stored contract, which
    ' is the state in which the contract box mirrors the login.
    If Me.textBoxLogin.Text = Settings.Instance.ADordadorContract Then
      checkBoxContract.Checked = True
    Else
      checkBoxContract.Checked = False
    End If


    Me.textBoxContract.Text = Settings.Instance.ADordadorContract

    Me.textBoxProxyServer.Text = Settings.Instance.AProxyServer
    Me.textBoxProxyLogin.Text = Settings.Instance.AProxyLogin
    Me.textBoxProxyPort.Text = Settings.Instance.AProxyPort.ToString
    Me.textBoxProxyPassword.Text = Settings.Instance.AProxyPassword.ToString
    ' If this changes the checkbox state, its CheckedChanged handler also shows or hides the proxy
    ' controls and resizes the form.
    Me.checkBoxEnableProxy.Checked = Settings.Instance.AUseProxy

    ' Starts the final check with link True, so a green result enables OK whatever the credential
    ' fields hold.
    VerifyingLink(True)

    Me.buttonOk.Select()

  End Sub

  Private Sub buttonOk_Click(sender As System.Object, e As System.EventArgs) Handles buttonOk.Click
    SaveSetting()
    ' For other KeyChoice values the settings are still saved, but this handler leaves
    ' DialogResult untouched.
    If _variantProxy = KeyChoice.OnLine Then
      Me.DialogResult = DialogResult.OK
    End If
  End Sub

  Private Sub SaveSetting()
    Settings.Instance.ADordadorContract = Me.textBoxContract.Text
    Settings.Instance.ADordadorLogin = Me.textBoxLogin.Text
    Settings.Instance.ADordadorPassword = Me.textBoxPassword.Text

    Settings.Instance.AProxyServer = Me.textBoxProxyServer.Text
    Settings.Instance.AProxyLogin = Me.textBoxProxyLogin.Text
    Dim port As Integer = 0
    ' Text that does not parse, such as "80a" or an empty box, leaves port at 0 and is stored as
    ' 0; "8080" is stored as 8080.
    Integer.TryParse(Me.textBoxProxyPort.Text, port)
    Settings.Instance.AProxyPort = port
    Settings.Instance.AProxyPassword = Me.textBoxProxyPassword.Text
    Settings.Instance.AUseProxy = Me.checkBoxEnableProxy.Checked

  End Sub

  Private Function Validated(checkLink As Boolean) As Boolean
    Dim validationContext = New ValidationContext(Me.tipValidation)
    Dim result As Boolean = True

    If String.IsNullOrEmpty(textBoxLogin.Text) OrElse String.IsNullOrEmpty(textBoxContract.Text) OrElse String.IsNullOrEmpty(textBoxPassword.Text) Then
      result = False
    End If


    ' Starting a check is a side effect of validating, so handlers that only need the flag pass
    ' False.
    If checkLink Then
      VerifyingLink(result)
    End If
    ' The bounds cover every Integer value, so no number is excluded by range; failures are
    ' reported through tipValidation.
    validationContext.ValidateInteger(Me.textBoxProxyPort, Integer.MinValue, Integer.MaxValue)
    ' The returned value combines the empty-field check above with the port validation; only the
    ' empty-field check reaches VerifyingLink as its link flag.
    result = result AndAlso validationContext.Validated


    Return result
  End Function

  ''' <summary>
  ''' A new worker is created each time because a busy BackgroundWorker cannot be started again.
  ''' Detaching the handlers from the old worker means a check still running finishes silently and
  ''' cannot overwrite a newer indicator.
  ''' </summary>
  Private Sub VerifyingLink(link As Boolean)
    m_BackgroundWorker.WorkerSupportsCancellation = True

    RemoveHandler m_BackgroundWorker.DoWork, m_DoWorkHandler
    RemoveHandler m_BackgroundWorker.RunWorkerCompleted, m_RunWorkerCompletedHandler
    m_BackgroundWorker.Dispose()
    m_BackgroundWorker = New System.ComponentModel.BackgroundWorker()
    m_DoWorkHandler = New System.ComponentModel.DoWorkEventHandler(AddressOf MyBackgroundProcess)
    AddHandler m_BackgroundWorker.DoWork, m_DoWorkHandler
    ' The lambda captures link, so a green result enables OK only when the caller passed True,
    ' while any error or a False result disables OK.
    m_RunWorkerCompletedHandler = Sub(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs)
                                    ' Фоновый Процесс результат проверки
                                    m_isAccessLink = e.Error Is Nothing AndAlso CBool(e.Result)
                                    If (m_isAccessLink = False) Then
                                      PictureNotComplete()
                                      Me.buttonOk.Enabled = False
                                    Else
                                      PictureComplete()
                                      Me.buttonOk.Enabled = link
                                    End If
                                  End Sub
    AddHandler m_BackgroundWorker.RunWorkerCompleted, m_RunWorkerCompletedHandler

    ' With a proxy in use, OK stays disabled until the check finishes; without one, OK keeps its
    ' current state during the check.
    If (Me.checkBoxEnableProxy.Checked) Then
      Me.buttonOk.Enabled = False
    End If

    PictureLoad()
    ' Only plain values are passed, because DoWork runs off the UI thread. The port goes as
    ' trimmed text and the password untrimmed, in the order MyBackgroundProcess unpacks them.
    m_BackgroundWorker.RunWorkerAsync(Tuple.Create(Me.checkBoxEnableProxy.Checked,
                                                   Me.textBoxProxyServer.Text.Trim(),
                                                   Me.textBoxProxyPort.Text.Trim(),
                                                   Me.textBoxProxyLogin.Text.Trim(),
                                                   Me.textBoxProxyPassword.Text))

  End Sub

  Private Sub UserControlEnableProxy_CheckedChanged(sender As Object, e As System.EventArgs) Handles checkBoxEnableProxy.CheckedChanged, textBoxProxyServer.TextChanged, textBoxProxyLogin.TextChanged,
                                                                                                     textBoxProxyPort.TextChanged, textBoxProxyPassword.TextChanged
    ' Validated(True) starts a new check whose completion handler later overrides this value; the
    ' expression keeps OK off in the meantime whenever a proxy is in use.
    buttonOk.Enabled = Validated(True) AndAlso Not checkBoxEnableProxy.Checked
    EnableProxyUserControl(checkBoxEnableProxy.Checked)

  End Sub

  ''' <summary>
  ''' Credential edits revalidate without starting a connection check, so the indicator keeps its
  ''' last result.
  ''' </summary>
  Private Sub UserControlDordador_TextChanged(sender As Object, e As System.EventArgs) Handles textBoxLogin.TextChanged, checkBoxContract.CheckedChanged, textBoxPassword.TextChanged, textBoxContract.TextChanged
    buttonOk.Enabled = Validated(False)
    If checkBoxContract.Checked Then
      ' Setting the contract text raises that box's TextChanged event, which runs this same
      ' handler again.
      Me.textBoxContract.Text = Me.textBoxLogin.Text
    End If
    ' While mirroring, the box is read-only, so the contract can only change through the login
    ' box.
    Me.textBoxContract.ReadOnly = checkBoxContract.Checked
    If checkBoxContract.Checked Then
      Me.textBoxContract.Text = Me.textBoxLogin.Text
    End If
  End Sub

  Private Sub buttonCancel_Click(sender As Object, e As System.EventArgs) Handles buttonCancel.Click
    Me.DialogResult = DialogResult.Cancel
  End Sub

#End Region

#Region "Send"

  Private Sub PictureNotFill()
    Me.labelLoad.Text = "Ожидайте ответа от сервера"
    pictureBoxLoad.Image = IconList.GetImage("LoadBarMini.gif")
  End Sub


  Private Sub ShowErrorMessage(ex As Exception)
    Alert.[Error]("Нет соединения с сервером, проверьте сетевое соединение", ex)
    Me.buttonOk.Enabled = Validated(True)
  End Sub


#End Region

#Region "Linked"


  Private Sub linkLabelDordador_LinkClicked(sender As System.Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles linkLabelDordador.LinkClicked
    ' Opens only the linked part of the label text, cut out by LinkArea's start and length, with
    ' the system's default handler.
    Process.Start("http:\\" & Me.linkLabelDordador.Text.Substring(Me.linkLabelDordador.LinkArea.Start, Me.linkLabelDordador.LinkArea.Length))
  End Sub
#End Region

#Region "Proxy"

  ''' <summary>
  ''' Shows or hides all four proxy boxes and their labels together with the form resize, so the
  ''' hidden fields never take up space.
  ''' </summary>
  Private Sub EnableProxyUserControl(flag As Boolean)
    Me.ChangeSizeForm(flag)
    textBoxProxyServer.Visible = flag
    textBoxProxyLogin.Visible = flag
    textBoxProxyPort.Visible = flag
    textBoxProxyPassword.Visible = flag

    labelProxyServer.Visible = flag
    labelProxyLogin.Visible = flag
    labelProxyPasssword.Visible = flag
    labelProxyPort.Visible = flag

  End Sub

  Private Sub ChangeSizeForm(eEfrsbSetting As Boolean)

    If (eEfrsbSetting) Then
      Me.Size = Me.MaximumSize
    Else
      Me.Size = Me.MinimumSize
    End If
    ' Keeps both buttons 48 pixels above the bottom edge after the resize: a 300-pixel-high form
    ' with a 23-pixel-high button puts its top at 229.
    buttonCancel.Location = New System.Drawing.Point(buttonCancel.Location.X, Me.Size.Height - 48 - buttonCancel.Size.Height)
    buttonOk.Location = New System.Drawing.Point(buttonOk.Location.X, Me.Size.Height - 48 - buttonOk.Size.Height)


  End Sub

#End Region


#Region "Proxy Label"


  ''' <summary>
  ''' Draws a red disc filling the picture box's client area. The new bitmap is assigned before the
  ''' old one is disposed, so the picture box never shows a disposed image.
  ''' </summary>
  Private Sub PictureNotComplete()
    Dim previous = m_indicatorBitmap
    m_indicatorBitmap = New Bitmap(Me.pictureBoxLoad.ClientSize.Width, Me.pictureBoxLoad.ClientSize.Height)
    Me.pictureBoxLoad.Image = m_indicatorBitmap
    If previous IsNot Nothing Then previous.Dispose()
    Using graphics = Drawing.Graphics.FromImage(Me.pictureBoxLoad.Image)
      graphics.PixelOffsetMode = Drawing2D.PixelOffsetMode.HighQuality
      Using brush As New SolidBrush(Color.Red)
        graphics.FillEllipse(brush, 0, 0, Me.pictureBoxLoad.ClientSize.Width, Me.pictureBoxLoad.ClientSize.Height)
      End Using
    End Using
    Me.labelLoad.Text = "Нет соединения с интернетом"

  End Sub

  ''' <summary>
  ''' Works like PictureNotComplete but draws a lime-green disc for a reachable connection.
  ''' </summary>
  Private Sub PictureComplete()
    Dim previous = m_indicatorBitmap
    m_indicatorBitmap = New Bitmap(Me.pictureBoxLoad.ClientSize.Width, Me.pictureBoxLoad.ClientSize.Height)
    Me.pictureBoxLoad.Image = m_indicatorBitmap
    If previous IsNot Nothing Then previous.Dispose()
    Using graphics = Drawing.Graphics.FromImage(Me.pictureBoxLoad.Image)
      graphics.PixelOffsetMode = Drawing2D.PixelOffsetMode.HighQuality
      Using brush As New SolidBrush(Color.LimeGreen)
        graphics.FillEllipse(brush, 0, 0, Me.pictureBoxLoad.ClientSize.Width, Me.pictureBoxLoad.ClientSize.Height)
      End Using
    End Using
    Me.labelLoad.Text = "Есть соединение с интернетом"


  End Sub

  ''' <summary>
  ''' The animated image replaces the disc, while m_indicatorBitmap keeps its last bitmap, which the
  ''' next red or green drawing disposes.
  ''' </summary>
  Private Sub PictureLoad()

    Me.pictureBoxLoad.Image = IconList.GetImage("LoadBarMini.gif")
    Me.labelLoad.Text = "Идёт проверка соединения с интернетом"
  End Sub
#End Region

#Region "Linked"


  Private Sub linkRecover_LinkClicked(sender As System.Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles linkRecover.LinkClicked
    Process.Start("https://portal.example/recover/")
  End Sub
#End Region


#Region "Backgroundworker Proxy"

  ''' <summary>
  ''' Фоновый Процесс проверка связи
  ''' </summary>
  ''' <param name="sender"></param>
  ''' <param name="e"></param>
  ''' <remarks></remarks>
  Private Sub MyBackgroundProcess(sender As Object, e As System.ComponentModel.DoWorkEventArgs)

    ' The items follow the order built in VerifyingLink: proxy enabled, server, port, login,
    ' password. Any other argument type makes DirectCast throw, and that exception reaches the
    ' completion handler as e.Error, which shows as no connection.
    Dim args = DirectCast(e.Argument, Tuple(Of Boolean, String, String, String, String))
    ' The returned value is boxed into e.Result and read back with CBool on the UI thread, and an
    ' exception thrown here is likewise shown as no connection.
    e.Result = Settings.VerifyingAccessLink(args.Item1,
                                            args.Item2,
                                            args.Item3,
                                            args.Item4,
                                            args.Item5,
                                            "")
  End Sub

#End Region


End Class
End Namespace
