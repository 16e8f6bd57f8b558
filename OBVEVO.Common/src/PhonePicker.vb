''' <summary>
''' The contact fields of a card: phone (city code and number), fax, mobile phone and e-mail. The
''' e-mail row (Label16, txtEmail) starts hidden; a form that keeps e-mail here shows it.
''' </summary>
Public Class PhonePicker
    Inherits UserControl

    Private ReadOnly txtPhoneCode As New TextBox With {.Location = New Point(70, 3), .Size = New Size(50, 20), .MaxLength = 10}
    Private ReadOnly txtPhone As New TextBox With {.Location = New Point(125, 3), .Size = New Size(120, 20)}
    Private ReadOnly txtFax As New TextBox With {.Location = New Point(320, 3), .Size = New Size(170, 20)}
    Private ReadOnly txtCellPhone As New TextBox With {.Location = New Point(70, 28), .Size = New Size(175, 20)}
    Public ReadOnly Label16 As New Label With {.Text = "Эл. почта", .Location = New Point(250, 31), .AutoSize = True, .Visible = False}
    Public ReadOnly txtEmail As New TextBox With {.Location = New Point(320, 28), .Size = New Size(170, 20), .Visible = False}

    Public Sub New()
        Size = New Size(500, 76)
        Controls.AddRange(New Control() {
            New Label With {.Text = "Телефон", .Location = New Point(0, 6), .AutoSize = True}, txtPhoneCode, txtPhone,
            New Label With {.Text = "Факс", .Location = New Point(250, 6), .AutoSize = True}, txtFax,
            New Label With {.Text = "Мобильный", .Location = New Point(0, 31), .AutoSize = True}, txtCellPhone,
            Label16, txtEmail})
    End Sub

    Public Property PhoneCode As String
        Get
            Return txtPhoneCode.Text
        End Get
        Set(value As String)
            txtPhoneCode.Text = value
        End Set
    End Property

    Public Property Phone As String
        Get
            Return txtPhone.Text
        End Get
        Set(value As String)
            txtPhone.Text = value
        End Set
    End Property

    Public Property Fax As String
        Get
            Return txtFax.Text
        End Get
        Set(value As String)
            txtFax.Text = value
        End Set
    End Property

    Public Property CellPhone As String
        Get
            Return txtCellPhone.Text
        End Get
        Set(value As String)
            txtCellPhone.Text = value
        End Set
    End Property

    Public Property Email As String
        Get
            Return txtEmail.Text
        End Get
        Set(value As String)
            txtEmail.Text = value
        End Set
    End Property

End Class
