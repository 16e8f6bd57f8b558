' Dialog that shows the given paths, explains in a hover tip why the user's edited request should
' be sent, and records a screen view with analytics. It closes with OK only when the consent box
' is ticked, so callers read DialogResult to learn whether consent was given.
Imports OBVEVO.Analytics
Namespace CreditorClaims
Public Class SendConsentForm
    Public Sub New(ByVal filesText As String)

        ' Этот вызов является обязательным для конструктора форм Windows Forms.
        Me.InitializeComponent()

        ' Добавьте все инициализации внутри вызова InitializeComponent().
        ToolTip1.InitialDelay = 500
        ToolTip1.ReshowDelay = 100
        ' The 32-second AutoPopDelay keeps the long multi-paragraph explanation up long enough to
        ' read.
        ToolTip1.AutoPopDelay = 32000
        rtbFilePath.Text = filesText

        Dim sb As New System.Text.StringBuilder
        ' vbCrLf plus AppendLine's own line break leaves a blank line after each paragraph.
        sb.AppendLine("Вы зарегистрировали ответ на запрос, который Вам помогла подготовить программа LORDATEC." + vbCrLf)
        sb.AppendLine("НО! Судя по содержимому файлового хранилища, Вы открывали подготовленный запрос в MS Word для редактирования" + vbCrLf + _
                   "несмотря на все усилия разработчиков LORDATEC приготовить для вас ""идеальный"" запрос, не нуждающийся в редактировании." + vbCrLf)
        sb.AppendLine("Разработчики очень стараются облегчить вашу работу и в очередном релизе исправить шаблоны документов так," + vbCrLf + _
                      "чтобы их не нужно было лишний раз редактировать." + vbCrLf)
        sb.AppendLine("Просим ваше согласия на передачу на сайт разработчиков отредактированного вами запроса, который создала программа LORDATEC" + vbCrLf)
        ToolTip1.SetToolTip(LinkLabel1, sb.ToString())
        GoogleAnalytics.Instance().SendScreen(Me.Text)
    End Sub

    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        ' An unticked box turns an OK press into Cancel.
        If chbAcept.Checked Then
            Me.DialogResult = Windows.Forms.DialogResult.OK
        Else
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
        End If
    End Sub
End Class
End Namespace
