Imports System.Text
Imports OBVEVO.Common
Imports log4net

Namespace MailRegistryForms
''' <summary>
''' Форма оповещения об ошибке заполнения адресата при регистрации исходящей корреспонденции
''' </summary>
Partial Class MailAddressErrorForm

    Private Shared ReadOnly log As ILog = log4net.LogManager.GetLogger(GetType(MailAddressErrorForm))

    ''' <summary>
    ''' Телефоны технической поддержки
    ''' </summary>
    Private Const SUPPORT_PHONE As String = "+7 (000) 000 00 00, +7 (000) 000 00 01"

    ''' <summary>
    ''' Ссылка на сайт Почты России
    ''' </summary>
    Private _russianPostURL As String = OBVEVO.Common.Settings.Instance.RussianPostLink & "indexes"

    Private _mailOutNum As String = String.Empty

    Private _mailOutAddress As String = String.Empty

    ''' <summary>
    ''' Иконка уведомления об ошибки
    ''' </summary>
    Private _iconImage As Bitmap = Nothing

    Private ReadOnly _heightWithoutLabelText As Integer

    Public Sub New()
        Me.ResizeRedraw = True
        InitializeComponent()
        ' Taken after InitializeComponent, so the designer sizes are used. Only the label's share
        ' changes later.
        _heightWithoutLabelText = Me.Height - lblAddressError.Height
    End Sub

    ''' <summary>
    ''' Номер исходящего
    ''' </summary>
    Public Property MailOutNum As String
        Get
            Return _mailOutNum
        End Get
        Set(value As String)
            _mailOutNum = value
            ' Each setter rebuilds the text and height, so the properties can be set in any order,
            ' before or after Load.
            SetTextLabel()
        End Set
    End Property

    ''' <summary>
    ''' Адрес исходящего
    ''' </summary>
    Public Property MailOutAddress As String
        Get
            Return _mailOutAddress
        End Get
        Set(value As String)
            _mailOutAddress = value
            SetTextLabel()
        End Set
    End Property

    Private Sub FormMailRegistryAddressError_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        AutoScaleDimensions = New SizeF(96.0F, 96.0F)
        AutoScaleMode = Windows.Forms.AutoScaleMode.Dpi

        ' Replaces the placeholder title from the designer.
        Text = System.Windows.Forms.Application.ProductName

        SetIcon()

        SetTextLabel()
    End Sub

    ''' <summary>
    ''' Сделать иконку уведомления об ошибки
    ''' </summary>
    Private Sub SetIcon()
        _iconImage = New Bitmap(pictureCustom.Width, pictureCustom.Height)

        Using graphic As Graphics = Graphics.FromImage(_iconImage)
            graphic.DrawIcon(SystemIcons.Warning, 0, 0)
        End Using

        pictureCustom.Image = _iconImage
    End Sub

    Private Sub MailAddressErrorForm_Disposed(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Disposed
        If _iconImage IsNot Nothing Then
            _iconImage.Dispose()
            _iconImage = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Сгенерировать текст ошибки
    ''' </summary>
    Private Function _getErrorText() As String
        Dim sb As StringBuilder = New StringBuilder

        sb.AppendFormat("Исходящее № {0}. ", MailOutNum)
        sb.AppendFormat("Почтой России не распознан адрес ""{0}"". ", MailOutAddress)

        sb.AppendLine()
        sb.AppendFormat("Проверьте правильность индекса адресата на сайте {0}.", _russianPostURL)

        sb.AppendLine()
        sb.AppendLine()
        sb.AppendLine("Обратите внимание на написание сокращений, важно чтобы они были написаны также как на сайте Почты России.")
        sb.AppendLine("Если в адресе указан абонентский ящик, то необходимо указывать адрес в формате: <индекс отделения почтовой связи>, а/я <номер абонентского ящика>.")
        sb.AppendLine("Название населённого пункта и другие детали при этом указывать не нужно.")

        sb.AppendLine("Если адрес написан верно, обратитесь в техническую поддержку LORDATEC.")
        sb.AppendFormat("Email: {0}, ", OBVEVO.Common.Settings.Instance.SupportEmail)
        sb.AppendLine()
        sb.AppendFormat("Телефоны: {0}, ", SUPPORT_PHONE)

        Return sb.ToString
    End Function

    ''' <summary>
    ''' Задать текст
    ''' </summary>
    Private Sub SetTextLabel()
        Dim errorText As String = _getErrorText()

        ' Cleared before the new text goes in, so a link range left from earlier text never lands
        ' on the new text. If the URL is not found, no link remains.
        lblAddressError.LinkArea = New Windows.Forms.LinkArea(0, 0)
        lblAddressError.Text = errorText

        ' Only the first occurrence becomes the link. The URL follows the number and address, so
        ' the same text inside either of those would take the link instead.
        Dim startIndex As Integer = errorText.IndexOf(_russianPostURL)

        If startIndex > -1 Then
            lblAddressError.LinkArea = New Windows.Forms.LinkArea(startIndex, _russianPostURL.Length)
        End If

        _setFormHeigth()
    End Sub

    ''' <summary>
    ''' Задать высоту формы
    ''' </summary>
    Private Sub _setFormHeigth()
        ' Width is fixed to the label's width. A height of 0 lets the text wrap to whatever height
        ' it needs; the label measures with its own rendering, border and padding included.
        Dim errorTextSize As Size = lblAddressError.GetPreferredSize(New Size(lblAddressError.Width, 0))

        ' The new height is the fixed part plus the label's preferred height. For example, with a
        ' base of 74 and a label height of 120, the form gets 194.
        Me.Height = _heightWithoutLabelText + errorTextSize.Height

        ' This is set after the form height because the label is anchored on all sides, and the
        ' height change stretches it too.
        lblAddressError.Height = errorTextSize.Height
    End Sub

    Private Sub lblAddressError_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lblAddressError.LinkClicked
        Try
            OBVEVO.Common.WinAPIWrapper.ShellExecute(_russianPostURL)
        Catch ex As Exception
            log.ErrorFormat("Ошибка при открытии ссылки URL: {0}, Сообщение об ошибке: {1}", _russianPostURL, ex.Message)

            GoTo Normal_Handler
        End Try

        Exit Sub
' Reached only when ShellExecute throws. The URL is then opened with iexplore.exe.
Normal_Handler:
        Diagnostics.Process.Start("iexplore.exe", _russianPostURL)
    End Sub

End Class
End Namespace
