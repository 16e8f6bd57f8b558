' Lists the license entries from LicenseManager2.ListManagers and saves a signed request for the
' checked ones to a file. Load fills and pre-checks the list, ItemCheck keeps the save button
' enabled only while an item is checked, and the click handler writes BuildCompoundRequest output.
Imports log4net

Namespace ManagerProcedureForms
Public Class CompoundKeyForm
  Private Shared ReadOnly Log As ILog = LogManager.GetLogger(GetType(CompoundKeyForm))

  Public Sub New()
    MyBase.new()

    'Этот вызов является обязательным для дизайнера форм Windows.
    InitializeComponent()

    'Добавьте код инициализации после вызова InitializeComponent
    OBVEVO.Analytics.GoogleAnalytics.Instance().SendScreen(Text)
  End Sub

  Private Sub CompoundKeyForm_Load(ByVal _sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    Cursor = Cursors.WaitCursor
    Try
      lbLicense.BeginUpdate()
      lbLicense.DataSource = LicenseManager2.ListManagers(True)
      For i As Integer = 0 To lbLicense.Items.Count - 1
        Dim ck As LicenseInfo = CType(lbLicense.Items(i), LicenseInfo)
        ' An entry starts checked if it is unregistered or expired, so a registered but expired
        ' entry is checked too.
        lbLicense.SetItemChecked(i, Not ck.IsRegistered OrElse ck.IsExpired)
      Next
      lbLicense.EndUpdate()
      btnCPToFile.Enabled = lbLicense.CheckedItems.Count > 0
      Left += 100
      Top += 60
    Finally
      Cursor = Cursors.Default
    End Try
  End Sub

  Private Sub lbLicense_ItemCheck(ByVal _sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles lbLicense.ItemCheck
    ' ItemCheck fires before CheckedItems changes, so the count is adjusted by the pending state:
    ' unchecking the last item gives 1 - 1 = 0 and disables the button.
    Dim count As Integer = lbLicense.CheckedItems.Count
    If e.NewValue = CheckState.Checked Then
      count += 1
    Else
      count -= 1
    End If
    btnCPToFile.Enabled = count > 0
  End Sub

  Private Sub btnCPToFile_Click(ByVal _sender As Object, ByVal e As System.EventArgs) Handles btnCPToFile.Click
    Try
      SaveFileDialog.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
      SaveFileDialog.FileName = "Запрос на регистрацию"
      If SaveFileDialog.ShowDialog(Me) = DialogResult.OK Then
        Dim sw As IO.StreamWriter = IO.File.CreateText(SaveFileDialog.FileName)
        Try
          sw.Write(BuildCompoundRequest())
        Finally
          sw.Close()
        End Try
      End If
    Catch
      ' Any failure, including one while building the request, ends up as this warning.
      OBVEVO.Common.Alert.Warning(Me, "Ошибка сохранения данных в файл")
    End Try
  End Sub

  Private Function BuildCompoundRequest() As String
    Dim arr As New ArrayList()
    Dim licW As LicenseInfo
    For Each licW In lbLicense.CheckedItems
      ' Each checked entry's AddManager result is collected, and the whole list is signed
      ' together.
      arr.Add(LicenseManager2.AddManager(licW.LastName, licW.MiddleName, licW.FirstName, licW.ElrolorNumber, True))
    Next
    Return LicenseKeys.BuildSignedRequest(arr)
  End Function
End Class
End Namespace
