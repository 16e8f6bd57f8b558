' Requires the user to tick an agreement checkbox before OK can confirm switching to offline mode.
' OK logs the consent and returns DialogResult.OK, while Cancel returns DialogResult.Cancel. On
' load the form also rescales itself for screens that are not at 96 DPI.
Imports log4net

Namespace CreditorClaims
Public Class OfflineAgreementForm
    Private ReadOnly Log As ILog = _
     log4net.LogManager.GetLogger(GetType(OfflineAgreementForm))


    Public Sub New()
        ' Этот вызов является обязательным для конструктора форм Windows.
        InitializeComponent()

        ' Добавьте код инициализации после вызова InitializeComponent().

    End Sub

    Private Sub FormAgreement_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load

        setDPIScaling()
        ' OK stays unavailable until CheckBoxAgreement raises CheckedChanged with a tick.
        AgreementBtn_OK.Enabled = False

    End Sub

    ''' <summary>
    ''' Устанавливает параметры DPI для формы.
    ''' </summary>
    Private Sub setDPIScaling()
        Dim scaleFactorX As Single = 1

        '   оригинальное разрешение
        Dim CurrentDpiX As Single = 96

        ' The factor is the screen's horizontal DPI over the 96 DPI base, and the X factor is used
        ' for both axes; for example, 144 DPI gives 1.5.
        Using g As Graphics = CreateGraphics()
            '   текущее разрешение
            scaleFactorX = g.DpiX / CurrentDpiX
        End Using

        '   если разрешение изменилось
        If Not scaleFactorX = 1 AndAlso Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None Then
            '   меняем коэффициент разрешения для элементов формы
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
            ' This runs only when AutoScaleMode is already None and the factor is not 1, so at 96
            ' DPI nothing is rescaled.
            Me.Scale(New SizeF(scaleFactorX, scaleFactorX))
        End If
    End Sub
    Private Sub CheckBoxAgreement_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CheckBoxAgreement.CheckedChanged

        If CheckBoxAgreement.Checked = True Then
            AgreementBtn_OK.Enabled = True
        Else
            AgreementBtn_OK.Enabled = False
        End If

    End Sub

    Private Sub AgreementBtn_Cancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles AgreementBtn_Cancel.Click
        Me.DialogResult = DialogResult.Cancel
    End Sub

    Private Sub AgreementBtn_OK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles AgreementBtn_OK.Click

        Log.InfoFormat("Пользователь согласился с условиями перехода в автономный режим.")
        Me.DialogResult = DialogResult.OK

    End Sub

   
End Class
End Namespace
