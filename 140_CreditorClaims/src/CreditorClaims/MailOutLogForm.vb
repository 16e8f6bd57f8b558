Imports OBVEVO.Common
Imports Microsoft
Imports OBVEVO.Analytics

Imports OBVEVO.Data
Namespace CreditorClaims
    Public Class MailOutLogForm

        Public Sub New()

            ' Этот вызов является обязательным для конструктора форм Windows Forms.
            InitializeComponent()

            ' Добавьте все инициализирующие действия после вызова InitializeComponent().
            GoogleAnalytics.Instance().SendScreen(Text)
        End Sub

        Public Sub New(ByVal nLogCount As Integer, ByVal nRowsCount As Integer, _
                        ByVal sLogText As String)

            ' Этот вызов является обязательным для конструктора форм Windows Forms.
            InitializeComponent()

            txtLog.Text = sLogText
            ' nRowsCount is the number of selected letters and nLogCount the number going into the
            ' new register, so the difference is already registered: 10 selected, 7 new gives 3.
            Label1.Text = "Для создания реестра выбраны " & nRowsCount & _
              " писем. Из них уже включены в реестры " & nRowsCount - nLogCount & " документов:"

            Label2.Text = "Создать реестр исходящей корреспонденции из " & nLogCount & _
             " документа(ов)? "

            GoogleAnalytics.Instance().SendScreen(Text)
        End Sub

    End Class
End Namespace
