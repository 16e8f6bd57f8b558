' Shows the user the expected column layout before an import and records whether they pressed OK.
' The constructor chooses one of two texts, and Load copies it into the label, so the text must be
' set before the form loads. The caller reads ImportConfirmed after the form closes.
Namespace ManagerProcedureForms
Public Class ImportMessageForm
    Private Sub FormImportMessage_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        lbTextMessage.Text = _textMessage
    End Sub
    ''' <summary>
    ''' Stays False unless btnOk is clicked, so closing the form any other way counts as declining
    ''' the import.
    ''' </summary>
    Public ImportConfirmed As Boolean = False
    Private _textMessage As String = String.Empty
    Public Sub New(Optional isMaster As Boolean = False)

        ' Этот вызов является обязательным для конструктора форм Windows Forms.
        InitializeComponent()

        ' Добавьте все инициализирующие действия после вызова InitializeComponent().
        If Not isMaster Then
            _textMessage = $"Для импорта списка работников в таблице должны быть колонки (именно в таком порядке!):{Environment.NewLine & Environment.NewLine}1) Фамилия (обязательное поле);{Environment.NewLine}2) Имя (обязательное поле);{Environment.NewLine}3) Отчество;{Environment.NewLine}4) Должность;{Environment.NewLine}5) Дата ознакомления с приказом об увольнении;{Environment.NewLine}6) Дата приказа об увольнении."
        Else
            ' These 17 columns match, in order, the positions 0 to 16 that ParsedDebtorWorker
            ' reads.
            _textMessage = $"Для импорта списка работников из 1C в таблице должны быть колонки:{Environment.NewLine & Environment.NewLine}1) Фамилия (обязательное поле);{Environment.NewLine}2) Имя (обязательное поле);{Environment.NewLine}3) Отчество;{Environment.NewLine}4) Вид документа;{Environment.NewLine}5) Дата выдачи документа;{Environment.NewLine}6) Кем выдан документ;{Environment.NewLine}7) Код подразделения;{Environment.NewLine}8) Номер документа;{Environment.NewLine}9) Серия документа;{Environment.NewLine}10) Должность;{Environment.NewLine}11) Адрес по прописке;{Environment.NewLine}12) Дата ознакомления с приказом об увольнении;{Environment.NewLine}13) Дата приказа об увольнении;{Environment.NewLine}14) Телефон;{Environment.NewLine}15) ИНН;{Environment.NewLine}16) СНИЛС;{Environment.NewLine}17) Банковские реквизиты."
        End If
    End Sub

    Private Sub btnOk_Click(sender As Object, e As EventArgs) Handles btnOk.Click
        ' Only records the choice. Closing the form is left to the button's dialog settings or to
        ' the caller.
        ImportConfirmed = True
    End Sub
End Class
End Namespace
