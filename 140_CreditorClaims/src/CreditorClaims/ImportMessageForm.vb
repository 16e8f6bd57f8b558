' Shows a message explaining which table columns an employee-list import expects, and records
' whether the user confirmed with OK. The constructor picks the text, the Load handler puts it on
' the label, and the OK handler sets the flag.
Namespace CreditorClaims
Public Class ImportMessageForm
   Public Sub New(Optional isRing As Boolean = False)
      InitializeComponent()

      ' The default, with isRing False, lists a short six-column layout. True lists the full
      ' seventeen-column layout.
      If Not isRing Then
         infoText = "Для импорта списка работников в таблице должны быть колонки (именно в таком порядке!):" & ControlChars.CrLf & ControlChars.CrLf & "1) Фамилия (обязательное поле);" & ControlChars.CrLf & "2) Имя (обязательное поле);" & ControlChars.CrLf & "3) Отчество;" & ControlChars.CrLf & "4) Должность;" & ControlChars.CrLf & "5) Дата ознакомления с приказом об увольнении;" & ControlChars.CrLf & "6) Дата приказа об увольнении."
      Else
         ' The order here matches the positions that ClipboardDebtorWorker reads from a
         ' tab-separated line, for example column 15 becoming INN. Reordering one side without the
         ' other would misplace fields.
         infoText = "Для импорта списка работников из 1C в таблице должны быть колонки:" & ControlChars.CrLf & ControlChars.CrLf & "1) Фамилия (обязательное поле);" & ControlChars.CrLf & "2) Имя (обязательное поле);" & ControlChars.CrLf & "3) Отчество;" & ControlChars.CrLf & "4) Вид документа;" & ControlChars.CrLf & "5) Дата выдачи документа;" & ControlChars.CrLf & "6) Кем выдан документ;" & ControlChars.CrLf & "7) Код подразделения;" & ControlChars.CrLf & "8) Номер документа;" & ControlChars.CrLf & "9) Серия документа;" & ControlChars.CrLf & "10) Должность;" & ControlChars.CrLf & "11) Адрес по прописке;" & ControlChars.CrLf & "12) Дата ознакомления с приказом об увольнении;" & ControlChars.CrLf & "13) Дата приказа об увольнении;" & ControlChars.CrLf & "14) Телефон;" & ControlChars.CrLf & "15) ИНН;" & ControlChars.CrLf & "16) СНИЛС;" & ControlChars.CrLf & "17) Банковские реквизиты."
      End If
   End Sub

#Region "UI"

#Region "Members"
   ''' <summary>
   ''' Within this class only btnOk_Click sets this to True, so closing the form any other way
   ''' leaves it False.
   ''' </summary>
   Public ImportConfirmed As Boolean = False
   Private infoText As String = String.Empty
#End Region

#Region "Handlers"
   ''' <summary>
   ''' The label is filled here from infoText, which the constructor has already set.
   ''' </summary>
   Private Sub FormImportMessage_Load(sender As Object, e As EventArgs) Handles Me.Load
      lbTextMessage.Text = infoText
   End Sub

   Private Sub btnOk_Click(sender As Object, e As EventArgs) Handles btnOk.Click
      ImportConfirmed = True
   End Sub
#End Region

#End Region
End Class
End Namespace
