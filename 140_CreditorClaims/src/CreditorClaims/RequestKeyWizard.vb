' Runs a four-page registration wizard that builds a key-request string for the service centre
' and, when given a license string, shows the resulting admin login. Load puts the panels into
' _pages in step order and shows step 0. btnNext_Click then prepares each step's data in a Select
' Case on _currentStep, and ShowStep redraws the page, titles and buttons from that index. The
' manager's name and number fields decide whether Next is enabled, through txtName_TextChanged and
' ValidateNames. Closing sets an OK result only on the last page.
Imports log4net
Imports OBVEVO.Common
Imports OBVEVO.Common.Validation
Imports OBVEVO.Analytics

Namespace CreditorClaims
Partial Public Class RequestKeyWizard
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' When True, Next on step 0 skips the manager-details page and builds the request with empty
    ''' name and number fields, and Load shows a shorter intro text.
    ''' </summary>
    Private _requestWithoutManager As Boolean = False
    ''' <summary>
    ''' Starts True so the first call to ValidateNames returns False and keeps Next disabled;
    ''' txtName_TextChanged clears it after that first call, so later edits are really validated.
    ''' </summary>
    Private _suppressValidation As Boolean = True
    ''' <summary>
    ''' Index into _pages and into both title arrays; ShowStep, btnNext_Click and the Closing
    ''' handler all read it.
    ''' </summary>
    Protected _currentStep As Integer = 0
    ''' <summary>
    ''' ShowStep hides every panel in this list and shows the one at the step index, so the order of
    ''' the Add calls defines the step numbering.
    ''' </summary>
    Protected _pages As ArrayList = New ArrayList()
    ''' <summary>
    ''' Titles and subtitles are read by step index, so they must stay aligned with the order of
    ''' _pages.
    ''' </summary>
    Protected _stepTitles() As String = {"Регистрация программы", "Данные управляющего", "Информация о программе", "Регистрация окончена"}
    Protected _stepSubtitles() As String = {"Запрос регистрационного ключа.", "Введите ваши регистрационные данные.", "Перешлите указанную информацию в Сервисный центр.", "Результаты выполнения процедуры регистрации."}

    Private Shared _log As ILog = LogManager.GetLogger(GetType(RequestKeyWizard))

    Public Sub New()
        MyBase.New()

        Me.InitializeComponent()
        ' Runs after InitializeComponent so that Me.Text already holds the form caption sent as
        ' the screen name.
        GoogleAnalytics.Instance().SendScreen(Me.Text)
    End Sub

    Private Sub RequestKeyWizard_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        _pages.Add(Me.pnlPage1)
        _pages.Add(Me.pnlPage2)
        _pages.Add(Me.pnlPage3)
        _pages.Add(Me.pnlPage4)

        If _requestWithoutManager Then
            Me.LabelStepZero.Text = "Мастер регистрации позволяет сформировать запрос на получение ключа регистрации. Запрос формируется на основе параметров конкретного компьютера. После получения строки запроса, пожалуйста, пришлите его на электронный адрес Сервисного центра."
        Else
            Me.LabelStepZero.Text = "Мастер регистрации позволяет сформировать запрос на получение ключа регистрации. " + Environment.NewLine + Environment.NewLine +
                           "Запрос формируется на основании Ф.И.О. управляющего, регистрационного номера управляющего на ЕФРСБ и параметров конкретного компьютера. " + Environment.NewLine + Environment.NewLine +
                           "После получения строки запроса, пожалуйста, пришлите его на электронный адрес Сервисного центра."
        End If

        Me.ShowStep(0, False)
    End Sub

    Public Sub ShowPackageDialog(ByVal lastName As String, ByVal middleName As String, ByVal firstName As String, ByVal managerNumber As String)
        ' Puts pnlPage3 ahead of the usual panels. When ShowDialog first shows the form, Load
        ' appends the four panels and ShowStep(0) shows pnlPage3 with the package already built,
        ' replacing the step index set below.
        _pages.Add(Me.pnlPage3)
        Me.BuildCustomerPackage(lastName.Trim(), middleName.Trim(), firstName.Trim(), managerNumber.Trim())
        ' Navigation is hidden so this dialog only displays the package and offers Close.
        Me.btnNext.Visible = False
        Me.btnBack.Visible = False
        Me.btnCancel.Text = "Закрыть"
        _currentStep = 3
        ShowDialog()
    End Sub

    Private Sub RequestKeyWizard_Closing(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' Only closing on the last page yields OK. Closing from an earlier step leaves the result
        ' unchanged, including Case 2 of btnNext_Click when it is not called with a license
        ' string.
        If _currentStep = _pages.Count - 1 Then
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
        End If
    End Sub

    Private Sub ShowStep(ByVal stepIndex As Integer, ByVal isFinal As Boolean)
        'скрываем видимые панели
        Dim page As System.Windows.Forms.Panel
        ' Each panel is also disabled, so controls on hidden pages cannot take input or focus.
        For Each page In _pages
            page.Visible = False
            page.Enabled = False
        Next

        Dim currentPage As System.Windows.Forms.Panel
        currentPage = CType(_pages.Item(stepIndex), System.Windows.Forms.Panel)
        currentPage.Visible = True
        currentPage.Enabled = True
        Me.lblStepDesc.Text = _stepTitles(stepIndex)
        Me.lblStepSubDesc.Text = _stepSubtitles(stepIndex)

        _currentStep = stepIndex
        ' Focus moves to the first name field whenever the manager-details page is the one shown.
        If Me.pnlPage2.Visible Then
            Me.txtLastName.Focus()
        End If

        Me.btnNext.Enabled = True
        ' Enabled was just forced to True, so re-running the change handler on step 1 recomputes
        ' whether Next is allowed.
        If stepIndex = 1 Then
            Me.txtName_TextChanged(Me, System.EventArgs.Empty)
        End If

        ' With four pages, step 3 shows Close. btnNext_Click shows step 2 with isFinal True, so it
        ' also reads Close while Cancel and Back stay enabled.
        Me.btnNext.Text = CType(IIf(stepIndex = _pages.Count - 1 OrElse isFinal, "&Закрыть", "&Далее >"), String)
        Me.btnCancel.Enabled = (stepIndex < _pages.Count - 1)
        Me.btnBack.Enabled = (Me.btnCancel.Enabled AndAlso stepIndex > 0)
    End Sub

    Private Sub BuildCustomerPackage(ByVal lastName As String, ByVal middleName As String, ByVal firstName As String, ByVal managerNumber As String)
        ' Serializes the manager record from LicenseManager2.AddManager into the text box that the
        ' clipboard and file buttons export; any exception propagates to the caller.
        txtCustomerPackage.Text = LicenseKeys.SerializeLicenseHolder(LicenseManager2.AddManager(lastName, middleName, firstName, managerNumber, False))
    End Sub

    Private Function ValidateNames() As Boolean
        ' While suppressed, returns False without creating a validation context.
        If Not _suppressValidation Then
            Dim validation As New ValidationContext(tolValidation)

            validation.ValidateStringOnly(txtLastName)
            validation.ValidateStringOnly(txtMiddleName)
            validation.ValidateStringOnly(txtFirstName)

            ' True only if the context reports all three name boxes as valid; the manager number
            ' is checked separately in txtName_TextChanged.
            ValidateNames = validation.Validated
        Else
            ValidateNames = False
        End If
    End Function

    Private Sub btnNext_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNext.Click
        Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
        Try
            ' Each case prepares the data of the step being left, and the shared increment after
            ' the Try moves forward. An exception keeps the current step.
            Select Case _currentStep
                Case 0
                    ' Increments once here and once after the Try, so this path jumps from step 0
                    ' straight to step 2.
                    If _requestWithoutManager Then
                        _currentStep += 1
                        Me.BuildCustomerPackage(String.Empty, String.Empty, String.Empty, String.Empty)
                    End If
                Case 1
                    Me.BuildCustomerPackage(Me.txtLastName.Text.Trim(), Me.txtMiddleName.Text.Trim(), Me.txtFirstName.Text.Trim(), Me.txtElrolorManagerNum.Text.Trim())
                Case 2
                    ' A real button click passes the Button as sender and closes the form here.
                    ' Only a call from code that passes a license string as sender loads the
                    ' licenses and moves on to step 3.
                    If TypeOf (sender) Is String Then
                        Me.rtbLoginPassInfo.Visible = False
                        Dim licenses() As LicenseInfo = LicenseManager2.LoadLicenses(CType(sender, String))
                        For Each license As LicenseInfo In licenses
                            _log.InfoFormat("Activate license: {0} {1} {2}", license.LastName, license.FirstName, license.MiddleName)
                        Next

                        ' An empty array fails on licenses(0) and ends in the Catch warning. A
                        ' first license without a login closes the form instead of showing
                        ' credentials.
                        If Not String.IsNullOrEmpty(licenses(0).Login) Then
                            Me.lblCongratulation.Text = String.Format("Уважаемый {0} {1}!", licenses(0).FirstName, licenses(0).MiddleName)
                            AppendColoredText(Me.rtbLoginPassInfo, "Внимание, сохраните данную информацию!", System.Drawing.Color.Red)
                            Me.rtbLoginPassInfo.AppendText(System.Environment.NewLine)
                            AppendLoginInfo(Me.rtbLoginPassInfo, licenses(0).Login)
                            Me.rtbLoginPassInfo.AppendText(System.Environment.NewLine)
                            Me.rtbLoginPassInfo.AppendText("Попросите администратора создать каждому пользователю свой персональный логин-пароль для работы в системе.")

                            Me.rtbLoginPassInfo.Visible = True
                        Else
                            Me.Close()
                        End If
                    Else
                        Me.Close()
                        Exit Sub
                    End If
                Case 3
                    Me.Close()
                    Exit Sub
            End Select
        Catch ex As Exception
            ' The cursor is reset here because Exit Sub skips the normal reset after ShowStep.
            Me.Cursor = System.Windows.Forms.Cursors.Default
            Alert.Warning(Me, ex.Message)
            Exit Sub
        End Try

        _currentStep += 1
        ' Passing True for step 2 makes that page show Close on the Next button.
        Me.ShowStep(Me._currentStep, Me._currentStep = 2)
        Me.Cursor = System.Windows.Forms.Cursors.Default
    End Sub

    Private Sub btnBack_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBack.Click
        If Me._currentStep > 0 Then
            Me.btnNext.Enabled = True
            Me.ShowStep(Me._currentStep - 1, False)
        End If
    End Sub

    Private Sub txtName_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLastName.TextChanged, txtMiddleName.TextChanged, txtFirstName.TextChanged, txtElrolorManagerNum.TextChanged
        Dim managerNumberText As String = Me.txtElrolorManagerNum.Text.Trim()

        Dim result As Boolean
        Dim managerNumber = 0
        ' Example: '12345' parses and allows Next if the names validate; '12a', blank text or a
        ' value beyond Integer range fails and keeps Next disabled.
        result = Integer.TryParse(managerNumberText, managerNumber)

        Me.btnNext.Enabled = If(ValidateNames(), result, False)

        ' Cleared after the first evaluation, so only that first pass is suppressed.
        If (_suppressValidation = True) Then _suppressValidation = False
    End Sub

    Private Sub btnCPToClipboard_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCPToClipboard.Click
        ' True keeps the text on the clipboard after the application exits.
        Clipboard.SetDataObject(Me.txtCustomerPackage.Text, True)
    End Sub

    Private Sub btnCPToFile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCPToFile.Click
        Try
            ' Defaults to the user's documents folder and a fixed file name.
            SaveFileDialog.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
            SaveFileDialog.FileName = "Запрос на регистрацию"

            If SaveFileDialog.ShowDialog(Me) = DialogResult.OK Then
                Dim file As System.IO.StreamWriter
                ' CreateText overwrites an existing file. The inner Finally closes the writer even
                ' if Write fails, and the outer Catch logs the error and warns the user.
                file = System.IO.File.CreateText(SaveFileDialog.FileName)
                Try
                    file.Write(txtCustomerPackage.Text)
                Finally
                    file.Close()
                End Try
            End If
        Catch ex As Exception
            _log.Error("Ошибка сохранения данных в файл", ex)
            Alert.Warning(Me, "Ошибка сохранения данных в файл")
        End Try
    End Sub

    Private Sub lnkEmail_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkEmail.LinkClicked
        Try
            ' Opens the mail client with the configured support address and a fixed subject;
            ' failures are only logged, with no message to the user.
            WinAPIWrapper.ShellExecute("mailto:" + Settings.Instance.SupportEmail +
                                       "?subject=[Помощник арбитражного управляющего] Запрос на регистрацию")
        Catch ex As Exception
            _log.Error("Error", ex)
        End Try

    End Sub

    Private Sub AppendColoredText(ByVal box As System.Windows.Forms.RichTextBox,
                    ByVal text As String,
                    ByVal textColor As System.Drawing.Color)
        box.AppendText(text)

        ' Selects just the appended tail so it can be coloured. Example: 10 characters plus 5
        ' appended gives TextLength 15, start 10, length 5. Max keeps the start from going
        ' negative.
        box.SelectionStart = Math.Max(0, box.TextLength - text.Length)
        box.SelectionLength = text.Length
        box.SelectionColor = textColor
    End Sub

    Private Sub AppendLoginInfo(ByVal box As System.Windows.Forms.RichTextBox, login As String)
        ' Alternates regular and bold segments so only the login and the password stand out.
        box.AppendText("Для администрирования программы используйте: логин '")

        AppendStyledText(box, login, True)

        AppendStyledText(box, "' и пароль '", False)
        AppendStyledText(box, "123", True)
        AppendStyledText(box, "'.", False)
    End Sub

    Private Sub AppendStyledText(ByVal box As System.Windows.Forms.RichTextBox,
                    ByVal text As String,
                    ByVal bold As Boolean)
        box.AppendText(text)

        box.SelectionStart = Math.Max(0, box.TextLength - text.Length)
        box.SelectionLength = text.Length
        If (bold = True) Then
            ' The new Font is built from the box font, so only the style changes and family and
            ' size stay the same.
            box.SelectionFont = New System.Drawing.Font(box.Font, System.Drawing.FontStyle.Bold)
        Else
            box.SelectionFont = New System.Drawing.Font(box.Font, System.Drawing.FontStyle.Regular)
        End If

    End Sub

    Private Sub lnkOpenElrolor_Click(sender As Object, e As EventArgs) Handles lnkOpenElrolor.Click

        ' Opens a fixed web page through the shell's default handler; exceptions are not caught
        ' here.
        System.Diagnostics.Process.Start("http://old.bankrot.fedresurs.ru/ArbitrManagersList.aspx")

    End Sub

End Class
End Namespace
