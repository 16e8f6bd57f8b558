' A three-page wizard takes a registration key as text, typed, pasted from the clipboard or read
' from a file, and activates it through LicenseManager2.LoadLicenses. It then shows a greeting and
' any administrator logins with the default password in a rich text box. Load registers the panels
' in step order, and ShowStep makes one visible and records it in _currentStep, which the Next,
' Back and Closing handlers all read. Only step 1 does real work. A failed load keeps the user on
' that step, and closing from the last step returns OK. ShowCompletion is a separate entry point
' that shows the result page for the license passed to the constructor.
Imports System.IO
Imports OBVEVO.Common
Imports OBVEVO.Data.BO

Namespace CreditorClaims
Public Class ApplyKeyWizard

    ''' <summary>
    ''' Shared by all instances; records each activated licensee and every load failure.
    ''' </summary>
    Private Shared ReadOnly Log As log4net.ILog = log4net.LogManager.GetLogger(GetType(ApplyKeyWizard))

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' The caption set by InitializeComponent is sent as the screen name, so this must stay
        ' after that call.
        OBVEVO.Analytics.GoogleAnalytics.Instance().SendScreen(Text)
    End Sub

    Public Sub New(ByVal license As LicenseInfo)
        ' Chaining to the parameterless constructor keeps component setup and the screen hit in
        ' one place.
        Me.New()

        ' Read only by ShowCompletion; the key-entry path uses the licenses it loads itself.
        _license = license
    End Sub

#Region "Members"

    Private _license As LicenseInfo
    ''' <summary>
    ''' When True, both greeting branches use a generic address instead of the licensee's first and
    ''' middle names.
    ''' </summary>
    Private _hideUserName As Boolean = False

#End Region

#Region "Properties"

    ''' <summary>
    ''' Index into _pages of the page now shown; Closing and btnNext_Click branch on it.
    ''' </summary>
    Protected _currentStep As Int32 = 0
    ''' <summary>
    ''' Filled in Load, so it is empty until the form is first shown.
    ''' </summary>
    Protected _pages As New ArrayList

    ''' <summary>
    ''' Indexed by step number, so it needs at least as many entries as the pages ShowStep is asked
    ''' to show.
    ''' </summary>
    Protected _stepTitles As String() = New String() {"Применение ключа регистрации", _
                       "Ввод ключа регистрации", _
                       "Регистрация окончена"}

    Protected _stepSubtitles As String() = New String() {"Процедура применения ключа регистрации.", _
                        "Введите ключ регистрации.", _
                        "Результаты выполнения процедуры регистрации."}

#End Region

#Region "Methods"

    Private Sub FormApplyKeyWizard_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Adding order defines the step numbers: 0 intro, 1 key entry, 2 results.
        _pages.Add(pnlPage1)
        _pages.Add(pnlPage2)
        _pages.Add(pnlPage3)

        ShowStep(0)
    End Sub

    Private Sub FormApplyKeyWizard_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' если сейчас последний шаг, то возвращаем "OK"
        If _currentStep = _pages.Count - 1 Then
            ' Reaching the last page means the key was accepted, so any close from there, by
            ' button or title bar, reports OK to the caller.
            DialogResult = System.Windows.Forms.DialogResult.OK
        End If
    End Sub

    Private Sub ShowStep(ByVal stepIndex As Integer)
        ' Скрываем все экраны
        For Each panel As System.Windows.Forms.Panel In _pages
            ' Disabling as well as hiding keeps controls on hidden pages out of the tab order and
            ' away from key presses.
            panel.Visible = False
            panel.Enabled = False
        Next

        Dim currentPanel As System.Windows.Forms.Panel = CType(_pages(stepIndex), System.Windows.Forms.Panel)
        currentPanel.Visible = True
        currentPanel.Enabled = True
        lblStepDesc.Text = _stepTitles(stepIndex)
        lblStepSubDesc.Text = _stepSubtitles(stepIndex)
        _currentStep = stepIndex

        ' Checked after the new panel is shown, so focus moves to the key box only on the
        ' key-entry step.
        If pnlPage2.Visible Then
            txtDeveloperPackage.Focus()
        End If
        btnBack.Enabled = stepIndex > 0
        btnNext.Enabled = True
        ' With three pages, step 2 gets the Close caption; its click reaches Case 2 in
        ' btnNext_Click and closes the form.
        btnNext.Text = CStr(IIf(stepIndex = _pages.Count - 1, "&Закрыть", "&Далее >"))
        If stepIndex = 1 Then
            ' Next was just forced on, so the key box is re-checked; an empty box disables it
            ' again when returning to step 1.
            txtDeveloperPackage_TextChanged(Me, EventArgs.Empty)
        End If
        ' On the results page Back and Cancel are hidden, so an activated key cannot be re-entered
        ' from the same dialog.
        btnCancel.Visible = stepIndex < _pages.Count - 1
        btnBack.Visible = btnCancel.Visible
    End Sub

    Public Sub ShowCompletion(Optional ByVal owner As System.Windows.Forms.Form = Nothing)
        ' Adding the results panel before ShowDialog runs Load makes _pages hold page3, page1,
        ' page2, page3, so Load's ShowStep(0) opens straight on the results page.
        _pages.Add(pnlPage3)
        Me.SuspendLayout()
        btnBack.Visible = False
        ' ShowStep never touches Next's visibility, so it stays hidden for the whole dialog.
        btnNext.Visible = False
        btnCancel.Text = "Закрыть"
        Me.StartPosition = FormStartPosition.CenterScreen

        Dim fLicKey As LicenseInfo = _license

        ' последний шаг
        ' вывод информации о лицензии.
        Me.TextBox1.Visible = False

        If _hideUserName Then
            Me.lblCongratulation.Text = "Уважаемый пользователь !"
        Else
            Me.lblCongratulation.Text = "Уважаемый " + fLicKey.FirstName + " " + fLicKey.MiddleName + "!"
        End If

        ' если для лицензии выдан пароль администратора, то выводим его.
        If (Not String.IsNullOrEmpty(fLicKey.Login)) Then
            Me.AppendColoredText(TextBox1, "Внимание, сохраните данную информацию!", System.Drawing.Color.Red)
            TextBox1.AppendText(ControlChars.CrLf)
            Me.AppendAdminCredentials(TextBox1, fLicKey.Login)
            TextBox1.AppendText(ControlChars.CrLf)
            TextBox1.AppendText("Попросите администратора создать каждому пользователю свой персональный логин-пароль для работы в системе.")
            Me.TextBox1.Visible = True
        End If

        Me.Text = "Завершение регистрации"
        ' Replaced before ShowDialog so that ShowStep(0) in Load shows this title for the results
        ' page at index 0.
        _stepTitles(0) = "Завершение этапов регистрации"
        Me.lblStepSubDesc.Visible = False
        Me.Label2.Text = "Регистрация прошла успешно"

        ' Modal; returns only after the user closes the form.
        Me.ShowDialog(owner)
    End Sub

    Private Sub btnNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNext.Click
        Cursor = Cursors.WaitCursor
        ' Computed before the Select, so a successful step 1 advances to 2, and step 0 simply
        ' falls through to step 1.
        Dim newIndentCnt As Int32 = _currentStep + 1
        Select Case _currentStep
            Case 1
                Try
                    'проверка введённых данных
                    ' если данные корректны, то активируем регистрацию
                    Dim licInfoArr As LicenseInfo() = LicenseManager2.LoadLicenses(txtDeveloperPackage.Text)
                    ' Exactly one license gets a personal greeting; any other count, including an
                    ' empty array, gets a generic greeting and a list of names.
                    If licInfoArr.Length = 1 Then
                        TextBox1.Visible = False
                        If (_hideUserName) Then
                            Me.lblCongratulation.Text = "Уважаемый пользователь !"
                        Else
                            Me.lblCongratulation.Text = "Уважаемый " + licInfoArr(0).FirstName + " " + licInfoArr(0).MiddleName + "!"
                        End If

                        ' если для лицензии выдан пароль администратора, то выводим его.
                        If Not String.IsNullOrEmpty(licInfoArr(0).Login) Then
                            Me.AppendColoredText(TextBox1, "Внимание, сохраните данную информацию!", System.Drawing.Color.Red)
                            TextBox1.AppendText(ControlChars.CrLf)
                            Me.AppendAdminCredentials(TextBox1, licInfoArr(0).Login)
                            TextBox1.AppendText(ControlChars.CrLf)
                            TextBox1.AppendText("Попросите администратора создать каждому пользователю свой персональный логин-пароль для работы в системе.")
                            Me.TextBox1.Visible = True
                        End If

                    Else
                        Me.lblCongratulation.Text = "Уважаемый пользователь !"

                        ' если есть администраторы, то выводим для них пароли
                        Dim hasAdmins As Boolean = _
                          licInfoArr.LongCount(Function(item As LicenseInfo) Not String.IsNullOrEmpty(item.Login)) > 0

                        If hasAdmins Then
                            Me.AppendColoredText(TextBox1, "Внимание, сохраните данную информацию!", System.Drawing.Color.Red)
                            TextBox1.AppendText(ControlChars.CrLf)
                        End If
                        TextBox1.AppendText("Были активированы ключи для следующих управляющих:" + ControlChars.CrLf)
                        For Each item As LicenseInfo In licInfoArr
                            TextBox1.AppendText("  - ")
                            TextBox1.AppendText(OBVEVO.Common.StringUtils.FullName(item.FirstName, item.MiddleName, item.LastName))
                            TextBox1.AppendText(ControlChars.CrLf)
                            ' VB string comparison treats Nothing as empty, so this matches the
                            ' IsNullOrEmpty test used for hasAdmins.
                            If item.Login <> String.Empty Then
                                TextBox1.AppendText("    ")
                                Me.AppendAdminCredentials(TextBox1, item.Login)
                                TextBox1.AppendText(ControlChars.CrLf)
                            End If
                        Next
                        If hasAdmins Then
                            TextBox1.AppendText(ControlChars.CrLf)
                            TextBox1.AppendText("Попросите администратора создать каждому пользователю свой персональный логин-пароль для работы в системе.")
                        End If
                        TextBox1.Visible = True
                    End If
                    ' Логируем результат применения ключа
                    Dim fLicKey As LicenseInfo
                    ' Logged only after the text is built, so a failure while building it is
                    ' logged as an error instead of an activation.
                    For Each fLicKey In licInfoArr
                        Log.InfoFormat("Activate license: {0} {1} {2}", fLicKey.LastName, fLicKey.FirstName, fLicKey.MiddleName)
                    Next
                Catch ex As OBVEVO.Data.BO.DeptorInfoEmptyException
                    Alert.Warning(Me, "Введен неверный ключ регистрации." & vbCrLf & _
                                       String.Format("Обратитесь в Сервисный центр {0} (код ошибки OxD).", "«Пример»"))
                    Log.Error("License error (deptor )", ex)
                    ' The cursor is restored here because Exit Sub skips the reset at the end of
                    ' the method.
                    Cursor = Cursors.Default
                    Exit Sub
                Catch ex As Exception
                    ' Выводим сообщение о неверности ключа.
                    Alert.Warning(Me, "Введен неверный ключ регистрации." & vbCrLf & _
                                      String.Format("Обратитесь в Сервисный центр {0}.", "«Пример»"))
                    Log.Error("License error", ex)
                    Cursor = Cursors.Default
                    Exit Sub
                End Try

            Case 2
                ' Closing sees the last step and sets DialogResult to OK.
                Close()
                Exit Sub

            Case Else

        End Select
        Me.ShowStep(newIndentCnt)
        Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Builds "login 'X' and password 'Y'." with the login and the default password from Settings
    ''' in bold.
    ''' </summary>
    Private Sub AppendAdminCredentials(ByVal box As RichTextBox, ByVal login As String)
        box.AppendText("Для администрирования программы используйте: логин '")
        Me.AppendStyledText(box, login, True)
        Me.AppendStyledText(box, "' и пароль '", False)
        Me.AppendStyledText(box, Settings.Instance.DefaultUserPassword, True)
        Me.AppendStyledText(box, "'.", False)
    End Sub

    ''' <summary>
    ''' Text is appended first, then its own span is selected to style it. For example, 5 characters
    ''' appended to reach a length of 50 give a selection from 45 to 50. Math.Max keeps the start
    ''' from going negative.
    ''' </summary>
    Private Sub AppendStyledText(ByVal box As RichTextBox, ByVal text As String, ByVal bold As Boolean)
        box.AppendText(text)
        box.SelectionStart = Math.Max(0, box.TextLength - text.Length)
        box.SelectionLength = text.Length
        If bold Then
            box.SelectionFont = New System.Drawing.Font(box.Font, FontStyle.Bold)
        Else
            ' An explicit regular font is set so text after a bold run is not left bold.
            box.SelectionFont = New System.Drawing.Font(box.Font, FontStyle.Regular)
        End If
    End Sub

    Private Sub AppendColoredText(ByVal box As RichTextBox, ByVal text As String, ByVal color As System.Drawing.Color)
        box.AppendText(text)
        ' Same span selection as AppendStyledText, but only the color is changed.
        box.SelectionStart = Math.Max(0, box.TextLength - text.Length)
        box.SelectionLength = text.Length
        box.SelectionColor = color
    End Sub

    Private Sub btnBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBack.Click
        If _currentStep > 0 Then
            ' ShowStep re-enables Next anyway, and on step 1 re-checks the key box.
            btnNext.Enabled = True
            ShowStep(_currentStep - 1)
        End If
    End Sub

    Private Sub txtDeveloperPackage_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtDeveloperPackage.TextChanged
        ' A key made only of whitespace keeps Next disabled.
        btnNext.Enabled = (txtDeveloperPackage.Text.Trim <> String.Empty)
    End Sub

    Private Sub btnDPFromClipboard_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDPFromClipboard.Click
        Dim dataObject As IDataObject = Clipboard.GetDataObject()
        ' Only plain text is taken; other clipboard content leaves the box unchanged. Setting Text
        ' fires TextChanged, which updates Next.
        If (dataObject.GetDataPresent(DataFormats.Text)) Then
            txtDeveloperPackage.Text = CStr(dataObject.GetData(DataFormats.Text))
        End If
    End Sub

    Private Sub btnDPFromFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDPFromFile.Click
        Try
            ' Opens in the user's Documents folder.
            OpenFileDialog.InitialDirectory = System.Environment.GetFolderPath(Environment.SpecialFolder.Personal)
            OpenFileDialog.FileName = "Ключ регистрации"
            If OpenFileDialog.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then
                ' Errors while opening or reading the file reach the outer Catch, which logs them
                ' and shows a warning.
                Dim reader As StreamReader = File.OpenText(OpenFileDialog.FileName)
                Try
                    txtDeveloperPackage.Text = reader.ReadToEnd()
                Finally
                    ' Runs even if ReadToEnd throws, so the file handle is released before the
                    ' outer Catch runs.
                    reader.Close()
                End Try
            End If
        Catch ex As Exception
            Log.Error("Ошибка загрузки данных из файла", ex)
            Alert.Warning(Me, "Ошибка загрузки данных из файла")
        End Try
    End Sub

#End Region

End Class
End Namespace
