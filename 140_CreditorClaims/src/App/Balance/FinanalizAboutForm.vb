' Shows an about window for the financial analysis section. On load, it fills a text box with a
' fixed notice naming the regulations the section follows. A link opens a Word document bundled
' with the program, which holds the table of balance sheet line codes. The constructor reports the
' screen to analytics only after the designer setup has run.
Imports System.Text
Imports OBVEVO.Common

Namespace App.Balance
''' <summary>
''' Summary description for FormAbout.
''' </summary>
Public Class FinanalizAboutForm
  Inherits System.Windows.Forms.Form

  Sub New()
    MyBase.New()
    '
    'Required for Windows Form Designer support
    '

    InitializeComponent()
    ' This runs after InitializeComponent, so the screen is reported under the title the form has
    ' by that point.
    OBVEVO.Analytics.GoogleAnalytics.Instance.SendScreen(Me.Text)
  End Sub

#Region "Private Methods"

  Private Sub LoadView(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
    Dim sb As New StringBuilder
    ' The notice ends with two line breaks, which leave empty space below it in the text box.
    sb.Append("Раздел финансового анализа в программе «Помощник арбитражного управляющего» ") _
        .Append("разработан в соответствии с постановлением Правительства РФ от 25 июня 2003 г. ") _
        .Append("№ 367 «Об утверждении правил проведения арбитражным управляющим финансового анализа», ") _
        .Append("и Приказом Минфина России от 06.04.2015 N 57н «О внесении изменений в нормативные правовые акты по бухгалтерскому учету».") _
                  .Append(vbNewLine).Append(vbNewLine)

    txtInfo.Text = sb.ToString()
    lblPoint.Text = "•"
  End Sub

  Private Sub lnkViewTables_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkViewTables.LinkClicked
    Try
      ' The path is built from the application base directory, not the working directory, so the
      ' Docs folder must sit next to the program.
      Dim pathFile = IO.Path.Combine(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Docs"), "FABalanceTable.doc")
      If Not IO.File.Exists(pathFile) Then
        Alert.Warning(Me, "Отсутствует файл с таблицей соответствия старых и новых кодов строк бухгалтерского баланса.")
      Else
        WinAPIWrapper.ShellExecute(pathFile)
      End If
    Catch ex As Exception
      ' Any failure, including one from the shell launch, ends in this single warning with no
      ' owner window.
      Alert.Warning(Nothing, "Ошибка при открытии документа FABalanceTable.doc. " & vbCrLf & vbCrLf & "Проверьте, что Microsoft Word корректно установлен на этом компьютере.")
    End Try
  End Sub

#End Region

End Class
End Namespace
