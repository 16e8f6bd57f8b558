' Drives a three-page wizard for entering and applying a support activation key. The Load handler
' registers three panels in _pages. ShowStep then shows one of them at a time and keeps the
' titles, descriptions and the Back, Next and Cancel buttons in line with _currentStep. On the key
' page, Next strips the dashes from the masked key and passes it to
' LicenseManager2.FindManagerByKey. Only a non-empty result with the activation flag set moves on
' to the final page, and closing from that page reports DialogResult.OK to the caller.
Imports log4net
Imports OBVEVO.Common
Imports OBVEVO.Analytics

Namespace CreditorClaims
Public Class ApplySupportKeyWizard

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Runs the parameterless constructor first so the controls exist, then keeps the license info
    ''' supplied by the caller.
    ''' </summary>
    Public Sub New(ByVal licenseInfo As LicenseInfo)
        MyClass.New()
        m_Activation = licenseInfo
    End Sub

#End Region

    Private Shared Log As ILog = LogManager.GetLogger(GetType(ApplySupportKeyWizard))

    Dim m_Activation As LicenseInfo

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        GoogleAnalytics.Instance().SendScreen(Text)
    End Sub

    Dim _keyApplied As Boolean = False

    Protected _currentStep As Integer = 0
    Protected _pages As ArrayList = New ArrayList()
    ''' <summary>
    ''' Indexed by step number in parallel with _pages and _stepDescriptions, so all three must keep
    ''' the same length and order.
    ''' </summary>
    Protected _stepTitles As String() = New String() _
    {
    "Применение ключа активации техподдержки",
    "Ввод ключа активации техподдержки",
    "Активация окончена"
    }
    Protected _stepDescriptions As String() = New String() _
    {
    "Процедура применения ключа активации технической поддержки.",
    "Введите ключ активации техподдержки.",
    "Результаты выполнения процедуры активации техподдержки."
    }


    ''' <summary>
    ''' The order of panels added here defines the step indices that ShowStep, btnNext_Click and the
    ''' title arrays rely on.
    ''' </summary>
    Private Sub ApplySupportKeyWizard_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        _pages.Add(pnlPage1)
        _pages.Add(pnlPage2)
        _pages.Add(pnlPage3)
        ShowStep(0)
    End Sub


    ''' <summary>
    ''' Only a close while the last page is showing is marked as success; closing earlier leaves
    ''' DialogResult unchanged here.
    ''' </summary>
    Private Sub ApplySupportKeyWizard_Closing(ByVal sender As Object, ByVal e As ComponentModel.CancelEventArgs) Handles MyBase.Closing
        If _currentStep = _pages.Count - 1 Then DialogResult = DialogResult.OK
    End Sub

    ''' <summary>
    ''' Hides and disables every panel first so only the requested one stays active; stepIndex must
    ''' be between 0 and _pages.Count - 1.
    ''' </summary>
    Private Sub ShowStep(ByVal stepIndex As Integer)
        For Each pnl As Panel In _pages
            pnl.Visible = False
            pnl.Enabled = False
        Next
        Dim p As Panel = _pages(stepIndex)
        p.Visible = True
        p.Enabled = True
        lblStepDesc.Text = _stepTitles(stepIndex)
        lblStepSubDesc.Text = _stepDescriptions(stepIndex)

        _currentStep = stepIndex

        If pnlPage2.Visible Then
            txtMaskedSupportKey.Focus()
        End If

        btnBack.Enabled = (stepIndex > 0)
        btnNext.Enabled = True
        btnNext.Text = IIf(stepIndex = _pages.Count - 1, "&Закрыть", "&Далее >")

        ' Re-runs the key completeness check so that Next, enabled just above, is disabled again
        ' when the key mask is not full.
        If stepIndex = 1 Then txtMaskedSupportKey_TextChanged(Me, EventArgs.Empty)

        ' On the last page Back and Cancel are hidden and Next, relabelled, is the only way out.
        btnCancel.Visible = stepIndex < _pages.Count - 1
        btnBack.Visible = btnCancel.Visible
    End Sub

    Private Sub btnNext_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnNext.Click
        Try
            Cursor = Cursors.WaitCursor

            Dim blnActivate As Boolean
            ' Defaults to advancing one page: step 0 goes straight to step 1, step 1 advances only
            ' after a successful activation, and step 2 closes the form instead.
            Dim NewStep As Integer = _currentStep + 1

            Select Case _currentStep
                Case 1
                    Try
                        TextBox1.Visible = False

                        ' Removes the dashes shown by the mask before the lookup; blnActivate is
                        ' filled in by reference and says whether the key could be activated.
                        Dim userState As String = LicenseManager2.FindManagerByKey(txtMaskedSupportKey.Text.Replace("-", ""), blnActivate)
                        If Not String.IsNullOrEmpty(userState) And blnActivate Then
                            lblCongratulation.Text = "Уважаемый " + userState + "!"
                            Label1.Text = "Был успешно активирован ключ технической поддержки"
                        ElseIf Not String.IsNullOrEmpty(userState) And Not blnActivate Then
                            Alert.Warning(Me, "Уважаемый " + userState + ", ключ активации технической поддержки нельзя применить без ключа регистрации." + vbNewLine +
                                          String.Format("Обратитесь в Сервисный центр {0}.", "АО «Пример Сервис»"))
                            Return
                        Else
                            ShowInvalidKeyWarning()
                            Return
                        End If
                    Catch ex As Exception
                        ShowInvalidKeyWarning()
                        Log.Error("License error", ex)
                        Return
                    End Try
                Case 2
                    Me.Close()
                    Return
                Case 0
            End Select

            ShowStep(NewStep)
        Finally
            ' Restores the cursor on every exit path, including the early Returns above.
            Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub ShowInvalidKeyWarning()
        Alert.Warning(Me, "Введен неверный ключ активации техподдержки." + vbNewLine +
                                          String.Format("Обратитесь в Сервисный центр {0}.", "АО «Пример Сервис»"))
    End Sub

    Private Sub btnBack_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnBack.Click
        If _currentStep > 0 Then
            btnNext.Enabled = True
            ShowStep(_currentStep - 1)
        Else
            Return
        End If
    End Sub

    Private Sub txtMaskedSupportKey_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtMaskedSupportKey.TextChanged
        ' Next is enabled only when every mask position is filled, so a partly typed key keeps it
        ' disabled.
        btnNext.Enabled = (txtMaskedSupportKey.Text.Trim() <> String.Empty AndAlso txtMaskedSupportKey.MaskFull)
    End Sub

    Private Sub btnDPFromClipboard_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnDPFromClipboard.Click
        Dim dataObject As IDataObject = System.Windows.Forms.Clipboard.GetDataObject

        ' Only text data is copied; assigning Text raises TextChanged, which re-evaluates whether
        ' Next is enabled.
        If (dataObject.GetDataPresent(DataFormats.Text)) Then
            txtMaskedSupportKey.Text = dataObject.GetData(DataFormats.Text)
        End If
    End Sub

End Class
End Namespace
