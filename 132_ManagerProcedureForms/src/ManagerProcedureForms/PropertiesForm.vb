' Lets the user view and change the application settings held in Common.Settings.Instance: page
' margins, report grouping and ordering, money units, envelope sender, fonts, proxy and
' document-opening options. Load copies the settings into the controls, and OK copies them back
' and calls Save. Closing any other way leaves the settings untouched, except for the report
' preview font, which is changed at once and put back on close. Edits to margin or proxy fields
' revalidate the form and start a background check of internet access through the entered proxy
' settings. The result of that check drives the indicator picture and the OK button. A few
' specific changes also send statistic events through the main controller.
Imports OBVEVO
Imports OBVEVO.Data.DBCommon
Imports Interop.Datamart

Namespace ManagerProcedureForms
Public Class PropertiesForm

    ''' <summary>
    ''' Font family and size chosen in this dialog; they are written to Settings only on OK.
    ''' </summary>
    Private _fontFamily As String
    Private _fontSize As Single
    Private _isInternetAvailable As Boolean
    ''' <summary>
    ''' Replaced by a new worker on each connection check, so only the most recent check can report
    ''' back.
    ''' </summary>
    Private _verificationWorker As New System.ComponentModel.BackgroundWorker
    Private dsUnitThousand As BindingSource = Nothing
    Private dsUnitThousandPhysical As BindingSource = Nothing
    ''' <summary>
    ''' Both handlers are kept in fields so the next check can detach them from the worker before
    ''' replacing it.
    ''' </summary>
    Private _doWorkHandler As System.ComponentModel.DoWorkEventHandler
    Private _completedHandler As System.ComponentModel.RunWorkerCompletedEventHandler
    ''' <summary>
    ''' Bitmap currently shown as the connected or disconnected indicator, kept so it can be
    ''' disposed when replaced.
    ''' </summary>
    Private _indicatorBitmap As Bitmap
    ''' <summary>
    ''' Set on the first preview-font change in this dialog session; calling it puts back the font
    ''' that was in Settings before that change.
    ''' </summary>
    Private _restoreReportPreviewFont As Action

    Public Sub New()
        MyBase.New()

        Me.InitializeComponent()

        ' When MaxDebtors is zero, only an administrator can toggle the log option; otherwise the
        ' checkbox is always disabled.
        If Launcher.Host.MaxDebtors = 0 Then
            cbSaveLog.Enabled = WorkspaceState.IsAdmin
        Else
            cbSaveLog.Enabled = False
        End If

        Analytics.GoogleAnalytics.Instance().SendScreen(Me.Text)
    End Sub

    Private Sub FormProperties_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' ReadSettings runs first so validation sees the loaded values. ValidateForm then also
        ' starts the first connection check.
        Me.ReadSettings()
        Me.btnOk.Enabled = ValidateForm(True)
    End Sub

    Public Sub SelectTab(ByVal tabName As String)
        Me.tabProperties.SelectTab(tabName)
    End Sub

#Region " Единицы измерения в отчете АУ "

    ''' <summary>
    ''' Index 0 holds True (thousands) and index 1 holds False. ReadSettings and btnOk_Click rely on
    ''' this order to map between the stored Boolean and the list position.
    ''' </summary>
    Private Function GetMoneyUnitList() As List(Of KeyValuePair(Of String, Boolean))

        Dim tDigits As New List(Of KeyValuePair(Of String, Boolean))
        tDigits.Add(New KeyValuePair(Of String, Boolean)("тыс. руб.", True))
        tDigits.Add(New KeyValuePair(Of String, Boolean)("руб.", False))

        Return tDigits
    End Function

    ''' <summary>
    ''' Each call builds a new list and BindingSource. This lets two combo boxes keep separate
    ''' selections instead of sharing one current position.
    ''' </summary>
    Private Function GetMoneyUnitBindingSource() As BindingSource
        Dim tDigits As List(Of KeyValuePair(Of String, Boolean)) = GetMoneyUnitList()
        Dim tBindingSource As New BindingSource
        tBindingSource.DataSource = tDigits

        Return tBindingSource
    End Function

    ''' <summary>
    ''' The combo shows the Key text and its value is the Boolean. Selecting an item moves the
    ''' BindingSource position, which btnOk_Click reads through Current.
    ''' </summary>
    Private Sub SetMoneyUnit(ByVal cmbMoneyUnit As ComboBox, ByVal bindingSource As BindingSource)
        cmbMoneyUnit.ValueMember = "Value"
        cmbMoneyUnit.DisplayMember = "Key"
        cmbMoneyUnit.DataSource = bindingSource
    End Sub
#End Region

    ''' <summary>
    ''' Setting the margin and proxy text boxes here raises their TextChanged handlers. Each of
    ''' those runs ValidateForm, so several connection checks may start during load; each one
    ''' replaces the worker of the one before.
    ''' </summary>
    Private Sub ReadSettings()
        Me.cbAskBeforeExit.Checked = Common.Settings.Instance.AAskBeforeExit
        Me.cbShowPanel.Checked = Common.Settings.Instance.AShowPanel
        ' Both radio buttons are derived from one Boolean, so exactly one of them is checked.
        Me.chkPostAddrForm1.Checked = Not Common.Settings.Instance.ANewPostAddressForm
        Me.chkPostAddrForm2.Checked = Common.Settings.Instance.ANewPostAddressForm
        Me.cbIntegrationPEP.Checked = Common.Settings.Instance.AIntegrationPEP
        Me.cbSaveLog.Checked = Common.Settings.Instance.ASaveLog
        Me.cbGenerateDocsInHtml.Checked = Common.Settings.Instance.AGenerateDocsInHtml

        Me.txtMarginTop.Text = Common.Settings.Instance.APageTop.ToString()
        Me.txtMarginBottom.Text = Common.Settings.Instance.APageBottom.ToString()
        Me.txtMarginLeft.Text = Common.Settings.Instance.APageLeft.ToString()
        Me.txtMarginRight.Text = Common.Settings.Instance.APageRight.ToString()
        Me.txtMarginParagraph.Text = Common.Settings.Instance.AParagraphMargin.ToString()

        If Common.Settings.Instance.AAdvGraphicView Then
            Me.rbtnAdvanced.Checked = True
        Else
            Me.rbtnStandart.Checked = True

        End If

        If Common.Settings.Instance.ASomeContactInPackage Then
            Me.rbPackage.Checked = True
        Else
            Me.rbSingle.Checked = True
        End If

        Me.CheckBoxPrintSecretary.Checked = Common.Settings.Instance.APrintSecretary

        Me.cbGroupAccountCategory.Checked = Common.Settings.Instance.AGroupAccountCategory
        Me.cbGroupAward.Checked = Common.Settings.Instance.AGroupAward
        Me.cbGroupCreditorCurClaim.Checked = Common.Settings.Instance.AGroupCreditorCurClaim
        Me.cbGroupObjectsKM.Checked = Common.Settings.Instance.AGroupObjectsKM

        Me.rbOrderByDate.Checked = Common.Settings.Instance.AOrderByDateAccountTrans
        Me.rbOrderByAccount.Checked = Common.Settings.Instance.AOrderByAccountTrans
        Me.rbOrderByCategory.Checked = Common.Settings.Instance.AOrderByCategoryAccountTrans
        Me.cbRegistryOff.Checked = Common.Settings.Instance.ARegistryOff
        Me.cbVAT.Checked = Common.Settings.Instance.AVAT

        Me.cbTakeSoldPrice.Checked = Common.Settings.Instance.TakeSoldPrice

        'в combobox и в настройках значения наоборот
        dsUnitThousand = GetMoneyUnitBindingSource()
        ' Example: AIsUnitThousand = True selects position 0 ("тыс. руб.", True). False selects
        ' position 1 ("руб.", False).
        dsUnitThousand.Position = If(Common.Settings.Instance.AIsUnitThousand, 0, 1)
        dsUnitThousandPhysical = GetMoneyUnitBindingSource()
        dsUnitThousandPhysical.Position = If(Common.Settings.Instance.AIsUnitThousandPhysical, 0, 1)
        SetMoneyUnit(Me.cmbIsUnitThousand, dsUnitThousand)
        SetMoneyUnit(Me.cmbIsUnitThousandPhysical, dsUnitThousandPhysical)

        Me.cbShowCreditorPercent.Checked = Common.Settings.Instance.AShowCreditorPercentsInBulletins

        ' If the stored value matches no case, no envelope radio button is checked here.
        ' btnOk_Click would then save ManagerDeptor2Short through its Else branch.
        Select Case Common.Settings.Instance.EnvelopeFrom
            Case Common.Settings.EnvelopeFromEnum.Manager
                Me.rbManager.Checked = True
            Case Common.Settings.EnvelopeFromEnum.Deptor
                Me.rbDeptor.Checked = True
            Case Common.Settings.EnvelopeFromEnum.ManagerDeptor
                Me.rbManagerDeptor.Checked = True
            Case Common.Settings.EnvelopeFromEnum.DeptorManager
                Me.rbDeptorManager.Checked = True
            Case Common.Settings.EnvelopeFromEnum.ManagerDeptor2
                Me.rbManagerDeptor2.Checked = True
            Case Common.Settings.EnvelopeFromEnum.ManagerDeptor2Short
                Me.rbManagerDeptor2Short.Checked = True
            Case Common.Settings.EnvelopeFromEnum.ManagerSRO
                Me.rbManagerSRO.Checked = True
        End Select

        Me._fontFamily = Common.Settings.Instance.AFontFamily
        Me._fontSize = Common.Settings.Instance.AFontSize
        ' Displays, for example, "Times New Roman, 12"; the text box only shows the choice, and
        ' the fields hold the values that are saved.
        Me.txtGarnitura.Text = Me._fontFamily & ", " & Me._fontSize
        Me.cbAdvancedQueue1.Checked = Common.Settings.Instance.AdvancedQueue1
        Me.cbAdvancedQueue2.Checked = Common.Settings.Instance.AdvancedQueue2
        Me.cbAdvancedQueue3.Checked = Common.Settings.Instance.AdvancedQueue3
        Me.cbAdvancedQueue4.Checked = Common.Settings.Instance.AdvancedQueue4
        Me.cbShowProcedureContinueHistory.Checked = Common.Settings.Instance.AShowProcedureContinueHistory
        ' The handler is attached only after the stored value has been applied. As a result,
        ' loading a checked value sends no statistic, and only later user toggles do.
        AddHandler cbShowProcedureContinueHistory.CheckedChanged, AddressOf cbShowProcedureContinueHistory_CheckedChanged
        Me.cbDashesInTablesReportAuIfEmpty.Checked = Common.Settings.Instance.DashesInTablesReportAuIfEmpty
        Me.cbUseMorpher.Checked = Common.Settings.Instance.AUseMorpher

        Me.rbNoProxy.Checked = Not Common.Settings.Instance.AUseProxy
        Me.rbManualProxy.Checked = Common.Settings.Instance.AUseProxy
        Me.tbProxyServer.Text = Common.Settings.Instance.AProxyServer
        Me.tbProxyPort.Text = Common.Settings.Instance.AProxyPort
        Me.tbProxyLogin.Text = Common.Settings.Instance.AProxyLogin
        Me.mtbProxyPassword.Text = Common.Settings.Instance.AProxyPassword
        Me.cbUseIE.Checked = Common.Settings.Instance.AUseIE
        Me.cbUseOtherProgram.Checked = Common.Settings.Instance.AUseOtherProgramForDoc
        Me.cbSaveDocumentInDocumentArchive.Checked = Common.Settings.Instance.SaveDocumentInDocumentArchive
        Me.tbProgramPath.Text = Common.Settings.Instance.AOtherProgramPath

        Me.cbConsiderTransferAccountTransactionInTotalSum.Checked = Common.Settings.Instance.AConsiderTransferAccountTransactionsInTotalSum
        Me.cbShowInitialSaldo.Checked = Common.Settings.Instance.AShowInitialSaldo

        Me.cbUseOldPacketRequest.Checked = Common.Settings.Instance.UseOldPacketRequest
        ' The link text is taken from the currently stored preview font, so it also reflects a
        ' change made earlier in this dialog.
        Me.SetLinkAboutFont()
    End Sub

    ''' <summary>
    ''' Despite its name, this method writes no settings. It restarts the proxy/internet check and
    ''' decides, when that check completes, whether OK is enabled; isValid is the field validation
    ''' result at the time of the call.
    ''' </summary>
    Private Sub WriteSettings(ByVal isValid As Boolean, ByVal skipCheckProxySettingsReachability As Boolean)
        'проверяем доступность интернет-страницы через прокси-сервер
        Me._verificationWorker.WorkerSupportsCancellation = True
        ' The handlers are detached before the old worker is disposed. A check still running on
        ' that worker can then no longer update the indicator or the OK button.
        RemoveHandler Me._verificationWorker.DoWork, Me._doWorkHandler
        RemoveHandler Me._verificationWorker.RunWorkerCompleted, Me._completedHandler
        Me._verificationWorker.Dispose()
        Me._verificationWorker = New System.ComponentModel.BackgroundWorker()
        ' With a manual proxy, OK stays disabled until the check completes and reports access.
        If Me.rbManualProxy.Checked = True AndAlso Not skipCheckProxySettingsReachability Then
            Me.btnOk.Enabled = False
        End If
        Me.ShowCheckingConnection()
        ' The control values are copied on the UI thread, because the DoWork lambda runs on a
        ' worker thread and must not read controls.
        Dim tUseProxy As Boolean = Me.rbManualProxy.Checked
        Dim tProxyServer As String = Me.tbProxyServer.Text.Trim
        Dim tProxyPort As String = Me.tbProxyPort.Text.Trim
        Dim tProxyLogin As String = Me.tbProxyLogin.Text.Trim
        Dim tProxyPassword As String = Me.mtbProxyPassword.Text
        Me._doWorkHandler = Sub(sender As Object, e As System.ComponentModel.DoWorkEventArgs)
                                e.Result = Common.Settings.VerifyingAccessLink(tUseProxy, tProxyServer, tProxyPort, tProxyLogin, tProxyPassword, "")
                            End Sub
        AddHandler Me._verificationWorker.DoWork, Me._doWorkHandler

        ' Example: manual proxy with no access leaves OK disabled even if the fields are valid. No
        ' proxy with no access, or access through either setting, sets OK to isValid.
        Me._completedHandler = Sub(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs)
                                   ' AndAlso keeps e.Result from being read when the check threw,
                                   ' since Result raises an exception in that case. A failed check
                                   ' counts as no connection.
                                   Me._isInternetAvailable = e.Error Is Nothing AndAlso CBool(e.Result)
                                   If Not Me._isInternetAvailable Then
                                       Me.ShowNoConnection()
                                       If Me.rbManualProxy.Checked = True AndAlso Not skipCheckProxySettingsReachability Then
                                           Me.btnOk.Enabled = False
                                           Return
                                       End If
                                       If Not skipCheckProxySettingsReachability Then
                                           Me.btnOk.Enabled = isValid
                                       End If
                                   Else
                                       Me.ShowConnection()
                                       If Not skipCheckProxySettingsReachability Then
                                           Me.btnOk.Enabled = isValid
                                       End If
                                   End If
                               End Sub
        AddHandler Me._verificationWorker.RunWorkerCompleted, Me._completedHandler
        Me._verificationWorker.RunWorkerAsync(Me)
    End Sub

    ''' <summary>
    ''' Validators mark invalid fields through the tipValidation tooltip. Margins must be numbers
    ''' from 0 to 15, the paragraph margin an integer from 0 to 30, and the port any Int32. Every
    ''' call in this form passes True, so the check always runs.
    ''' </summary>
    Private Function ValidateForm(ByVal checkProxyReachability As Boolean) As Boolean
        Dim tValidator = New Common.Validation.ValidationContext(Me.tipValidation)
        tValidator.ValidateDouble(Me.txtMarginTop, 0, 15)
        tValidator.ValidateDouble(Me.txtMarginBottom, 0, 15)
        tValidator.ValidateDouble(Me.txtMarginLeft, 0, 15)
        tValidator.ValidateDouble(Me.txtMarginRight, 0, 15)
        tValidator.ValidateInteger(Me.txtMarginParagraph, 0, 30)
        ' The port is validated even when no proxy is used, so a non-integer port makes the form
        ' invalid in either proxy mode.
        tValidator.ValidateInteger(Me.tbProxyPort, Int32.MinValue, Int32.MaxValue)
        Me.WriteSettings(tValidator.Validated, Not checkProxyReachability)
        Return tValidator.Validated
    End Function

    Private Sub __ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles txtMarginParagraph.TextChanged, txtMarginRight.TextChanged, txtMarginLeft.TextChanged, txtMarginBottom.TextChanged, txtMarginTop.TextChanged

        ' The margin fields set OK from this synchronous result, except that a manual proxy keeps
        ' OK off until the connection check's completion sets it.
        Me.btnOk.Enabled = ValidateForm(True) AndAlso Not Me.rbManualProxy.Checked
    End Sub

    Private Sub TextBoxProxy_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles tbProxyPort.TextChanged, tbProxyServer.TextChanged, mtbProxyPassword.TextChanged, tbProxyLogin.TextChanged

        ' The return value is ignored here. The OK button is set only by the check's completion
        ' handler.
        Me.ValidateForm(True)
    End Sub

    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click

        ' The wait cursor is restored in Finally. If parsing or saving throws, DialogResult stays
        ' unset and the exception propagates.
        Cursor = Cursors.WaitCursor
        Try
            ' Margins are rounded to two decimals, for example 1.256 becomes 1.26. Parsing uses
            ' the current culture, as the validator is expected to.
            Dim tMarginTop = System.Math.Round(Double.Parse(Me.txtMarginTop.Text), 2)
            Dim tMarginBottom = System.Math.Round(Double.Parse(Me.txtMarginBottom.Text), 2)
            Dim tMarginLeft = System.Math.Round(Double.Parse(Me.txtMarginLeft.Text), 2)
            Dim tMarginRight = System.Math.Round(Double.Parse(Me.txtMarginRight.Text), 2)
            Dim tMarginParagraph As Integer
            ' A paragraph margin that does not parse keeps the stored value instead of failing the
            ' whole save.
            Try
                tMarginParagraph = Integer.Parse(Me.txtMarginParagraph.Text)
            Catch ex As Exception
                tMarginParagraph = Common.Settings.Instance.AParagraphMargin
            End Try

            ' This must run before AGroupObjectsKM is overwritten below, since it compares the
            ' stored value with the checkbox.
            Me.SendAboutGroupObjectsKMDisabled()

            Common.Settings.Instance.APageTop = tMarginTop
            Common.Settings.Instance.APageBottom = tMarginBottom
            Common.Settings.Instance.APageLeft = tMarginLeft
            Common.Settings.Instance.APageRight = tMarginRight
            Common.Settings.Instance.AParagraphMargin = tMarginParagraph

            Common.Settings.Instance.AFontFamily = Me._fontFamily
            ' The chooser already rounds the size to a whole number, so CInt does not change a
            ' size picked there.
            Common.Settings.Instance.AFontSize = CInt(Me._fontSize)

            Common.Settings.Instance.AAskBeforeExit = Me.cbAskBeforeExit.Checked
            Common.Settings.Instance.AShowPanel = Me.cbShowPanel.Checked
            Common.Settings.Instance.ANewPostAddressForm = Me.chkPostAddrForm2.Checked
            Common.Settings.Instance.APrintSecretary = Me.CheckBoxPrintSecretary.Checked
            Common.Settings.Instance.AGroupAccountCategory = Me.cbGroupAccountCategory.Checked
            Common.Settings.Instance.AGroupAward = Me.cbGroupAward.Checked
            Common.Settings.Instance.AGroupCreditorCurClaim = Me.cbGroupCreditorCurClaim.Checked
            Common.Settings.Instance.AGroupObjectsKM = Me.cbGroupObjectsKM.Checked
            Common.Settings.Instance.ARegistryOff = Me.cbRegistryOff.Checked
            Common.Settings.Instance.AVAT = Me.cbVAT.Checked
            Common.Settings.Instance.AAdvGraphicView = Me.rbtnAdvanced.Checked
            Common.Settings.Instance.ASomeContactInPackage = Me.rbPackage.Checked

            Common.Settings.Instance.AOrderByDateAccountTrans = Me.rbOrderByDate.Checked
            Common.Settings.Instance.AOrderByAccountTrans = Me.rbOrderByAccount.Checked
            Common.Settings.Instance.AOrderByCategoryAccountTrans = Me.rbOrderByCategory.Checked

            ' Current is the selected list item. Its Boolean Value is stored directly, so "тыс.
            ' руб." stores True.
            Common.Settings.Instance.AIsUnitThousand = CType(dsUnitThousand.Current, KeyValuePair(Of String, Boolean)).Value
            Common.Settings.Instance.AIsUnitThousandPhysical = CType(dsUnitThousandPhysical.Current, KeyValuePair(Of String, Boolean)).Value

            Common.Settings.Instance.AShowCreditorPercentsInBulletins = Me.cbShowCreditorPercent.Checked
            Common.Settings.Instance.TakeSoldPrice = Me.cbTakeSoldPrice.Checked

            Common.Settings.Instance.AIntegrationPEP = Me.cbIntegrationPEP.Checked
            Common.Settings.Instance.ASaveLog = Me.cbSaveLog.Checked
            Common.Settings.Instance.AGenerateDocsInHtml = Me.cbGenerateDocsInHtml.Checked
            ' The radio buttons are tested in order. If none of the earlier ones is checked, the
            ' Else branch stores ManagerDeptor2Short.
            If Me.rbManager.Checked Then
                Common.Settings.Instance.EnvelopeFrom = Common.Settings.EnvelopeFromEnum.Manager
            ElseIf Me.rbDeptor.Checked Then
                Common.Settings.Instance.EnvelopeFrom = Common.Settings.EnvelopeFromEnum.Deptor
            ElseIf Me.rbManagerDeptor.Checked Then
                Common.Settings.Instance.EnvelopeFrom = Common.Settings.EnvelopeFromEnum.ManagerDeptor
            ElseIf Me.rbDeptorManager.Checked Then
                Common.Settings.Instance.EnvelopeFrom = Common.Settings.EnvelopeFromEnum.DeptorManager
            ElseIf Me.rbManagerDeptor2.Checked Then
                Common.Settings.Instance.EnvelopeFrom = Common.Settings.EnvelopeFromEnum.ManagerDeptor2
            ElseIf Me.rbManagerSRO.Checked Then
                Common.Settings.Instance.EnvelopeFrom = Common.Settings.EnvelopeFromEnum.ManagerSRO
            Else
                Common.Settings.Instance.EnvelopeFrom = Common.Settings.EnvelopeFromEnum.ManagerDeptor2Short
            End If
            Common.Settings.Instance.AdvancedQueue1 = Me.cbAdvancedQueue1.Checked
            Common.Settings.Instance.AdvancedQueue2 = Me.cbAdvancedQueue2.Checked
            Common.Settings.Instance.AdvancedQueue3 = Me.cbAdvancedQueue3.Checked
            Common.Settings.Instance.AdvancedQueue4 = Me.cbAdvancedQueue4.Checked
            Common.Settings.Instance.AShowProcedureContinueHistory = Me.cbShowProcedureContinueHistory.Checked
            Common.Settings.Instance.DashesInTablesReportAuIfEmpty = Me.cbDashesInTablesReportAuIfEmpty.Checked
            Common.Settings.Instance.AUseMorpher = Me.cbUseMorpher.Checked
            Common.Settings.Instance.AUseProxy = Not Me.rbNoProxy.Checked
            ' Proxy details are written only when a proxy is used. Choosing no proxy keeps the
            ' previously stored server, port, login and password.
            If Common.Settings.Instance.AUseProxy Then
                Common.Settings.Instance.AProxyServer = Me.tbProxyServer.Text.Trim()
                Common.Settings.Instance.AProxyPort = CInt(Me.tbProxyPort.Text.Trim())
                Common.Settings.Instance.AProxyLogin = Me.tbProxyLogin.Text.Trim()
                Common.Settings.Instance.AProxyPassword = Me.mtbProxyPassword.Text
            End If

            Common.Settings.Instance.AUseIE = Me.cbUseIE.Checked
            Common.Settings.Instance.AOtherProgramPath = Me.tbProgramPath.Text
            Common.Settings.Instance.AUseOtherProgramForDoc = cbUseOtherProgram.Checked
            Common.Settings.Instance.SaveDocumentInDocumentArchive = cbSaveDocumentInDocumentArchive.Checked

            'Настройка по умолчанию включенная. Здесь, при первом включении, отправляем статистику, чтобы
            ' анализировать - закрывают сведения о переносах или продолжают пользоваться расчетами
            If Not Common.Settings.Instance.AConsiderTransferAccountTransactionsInTotalSum AndAlso
                Me.cbConsiderTransferAccountTransactionInTotalSum.Checked Then
                ValueOnChanged(DMStatisticSections.FormPropertiesConsiderTransfersInTotalSums)
            End If

            Common.Settings.Instance.AConsiderTransferAccountTransactionsInTotalSum = Me.cbConsiderTransferAccountTransactionInTotalSum.Checked
            Common.Settings.Instance.AShowInitialSaldo = Me.cbShowInitialSaldo.Checked

            Common.Settings.Instance.UseOldPacketRequest = Me.cbUseOldPacketRequest.Checked

            ' Save is called after every value has been assigned. A preview font changed in this
            ' session is already in Settings, so it is saved too.
            Common.Settings.Instance.Save()
        Finally
            Cursor = Cursors.Default
        End Try

        ' Setting DialogResult to OK closes the modal dialog. It also tells the FormClosed handler
        ' to keep the new preview font.
        Me.DialogResult = DialogResult.OK
    End Sub

    ''' <summary>
    ''' Sends a statistic only when grouping was on in the stored settings and the user has turned
    ''' it off; other transitions send nothing.
    ''' </summary>
    Private Sub SendAboutGroupObjectsKMDisabled()
        If Common.Settings.Instance.AGroupObjectsKM AndAlso Not Me.cbGroupObjectsKM.Checked Then
            ValueOnChanged(DMStatisticSections.UncheckingCheckboxObjectsBankruptcyEstateOneGroup)
        End If
    End Sub

    Private Sub ValueOnChanged(ByVal section As DMStatisticSections)
        ' The cast assumes the base controller instance is a MainController. No extra data is sent
        ' with the section.
        CType(UIBase.AMABaseController.Instance, MainController).DoSendStatisticToDatamart(section, Nothing)
    End Sub

    Private Sub btnChooseFont_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles btnChooseFont.Click

        ' The dialog starts from the pending family and size, not from the stored ones. The
        ' temporary Font is disposed once the dialog closes.
        Dim tFont As New Font(Me._fontFamily, Me._fontSize)
        Me.dlgChooseFont.Font = tFont
        Me.dlgChooseFont.FontMustExist = True
        Me.dlgChooseFont.ShowColor = False
        Me.dlgChooseFont.ShowEffects = False
        Me.dlgChooseFont.ShowApply = False

        Dim result As DialogResult = Me.dlgChooseFont.ShowDialog()
        If (result = DialogResult.OK) Then
            Me._fontFamily = Me.dlgChooseFont.Font.Name
            ' The point size is rounded and kept between 5 and 50; for example, 7.6 becomes 8 and
            ' 72 becomes 50.
            Me._fontSize = CSng(Math.Round(Me.dlgChooseFont.Font.SizeInPoints))
            If (Me._fontSize > 50) Then
                Me._fontSize = 50
            End If
            If (Me._fontSize < 5) Then
                Me._fontSize = 5
            End If
            Me.txtGarnitura.Text = Me._fontFamily & ", " & Me._fontSize
        End If
        tFont.Dispose()
    End Sub

    ''' <summary>
    ''' Enables the proxy fields only for a manual proxy, then revalidates so the connection check
    ''' uses the new mode.
    ''' </summary>
    Private Sub RadioButtonUseProxy_CheckedChanged(ByVal useProxy As Boolean)
        Me.tbProxyServer.Enabled = useProxy
        Me.tbProxyPort.Enabled = useProxy
        Me.tbProxyLogin.Enabled = useProxy
        Me.mtbProxyPassword.Enabled = useProxy
        Me.ValidateForm(True)
    End Sub


    Private Sub rbNoProxy_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbNoProxy.CheckedChanged
        ' CheckedChanged fires both for the button being cleared and for the one being checked.
        ' This guard makes the shared logic run once per switch.
        If Me.rbNoProxy.Checked Then
            Me.RadioButtonUseProxy_CheckedChanged(False)
        End If
    End Sub

    Private Sub rbManualProxy_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbManualProxy.CheckedChanged
        If Me.rbManualProxy.Checked Then
            Me.RadioButtonUseProxy_CheckedChanged(True)
        End If
    End Sub

    ''' <summary>
    ''' Draws a red filled circle over the whole client area of the picture box on a fresh bitmap.
    ''' </summary>
    Private Sub ShowNoConnection()
        Me.SetIndicatorBitmap()
        Using graphics As Graphics = Graphics.FromImage(Me.pictureBoxInternetIndicator.Image)
            graphics.PixelOffsetMode = Drawing2D.PixelOffsetMode.HighQuality
            Using tBrush As New SolidBrush(Color.Red)
                graphics.FillEllipse(tBrush, 0, 0, Me.pictureBoxInternetIndicator.ClientSize.Width,
                                     Me.pictureBoxInternetIndicator.ClientSize.Height)
            End Using
        End Using
        Me.labelInternetIndicator.Text = "Нет соединения с интернетом"
    End Sub

    ''' <summary>
    ''' Same as ShowNoConnection but with a green circle and the connected label.
    ''' </summary>
    Private Sub ShowConnection()
        Me.SetIndicatorBitmap()
        Using graphics As Graphics = Graphics.FromImage(Me.pictureBoxInternetIndicator.Image)
            graphics.PixelOffsetMode = Drawing2D.PixelOffsetMode.HighQuality
            Using tBrush As New SolidBrush(Color.LimeGreen)
                graphics.FillEllipse(tBrush, 0, 0, Me.pictureBoxInternetIndicator.ClientSize.Width,
                                     Me.pictureBoxInternetIndicator.ClientSize.Height)
            End Using
        End Using
        Me.labelInternetIndicator.Text = "Есть соединение с интернетом"
    End Sub

    ''' <summary>
    ''' The new bitmap is assigned before the old one is disposed, so the picture box never holds a
    ''' disposed image.
    ''' </summary>
    Private Sub SetIndicatorBitmap()
        Dim tOldBitmap As Bitmap = Me._indicatorBitmap
        Me._indicatorBitmap = New Bitmap(Me.pictureBoxInternetIndicator.ClientSize.Width,
                                         Me.pictureBoxInternetIndicator.ClientSize.Height)
        Me.pictureBoxInternetIndicator.Image = Me._indicatorBitmap
        If tOldBitmap IsNot Nothing Then
            tOldBitmap.Dispose()
        End If
    End Sub

    Private Sub ShowCheckingConnection()
        ' The animated image from IconList replaces the indicator bitmap while the check runs. The
        ' old bitmap stays in _indicatorBitmap until the next SetIndicatorBitmap call.
        Me.pictureBoxInternetIndicator.Image = UIBase.IconList.GetImage("LoadBarMini.gif")
        Me.labelInternetIndicator.Text = "Идёт проверка соединения с интернетом"
    End Sub

    Private Sub btnSelectProgram_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelectProgram.Click
        Using dialogFileOpen As OpenFileDialog = New OpenFileDialog
            If (dialogFileOpen.ShowDialog = DialogResult.OK) Then
                Me.tbProgramPath.Text = dialogFileOpen.FileName
            End If
        End Using
    End Sub

    Private Sub cbUseOtherProgram_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbUseOtherProgram.CheckedChanged
        ' The browse button is usable only while the option to open documents with another program
        ' is checked.
        btnSelectProgram.Enabled = cbUseOtherProgram.Checked
    End Sub

    Private Sub cbShowProcedureContinueHistory_CheckedChanged(sender As Object, e As EventArgs)
        If cbShowProcedureContinueHistory.Checked Then
            CType(UIBase.AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.FormPropertiesShowProcedureContinueHistoryChecked, Nothing)
        End If
    End Sub


    Private Sub lnkShowManagerReportSettings_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkShowManagerReportSettings.LinkClicked
        Dim form As GARTARO.Data.CS.ManagerProcedure.Report.Forms.FormManagerReportSettings = New GARTARO.Data.CS.ManagerProcedure.Report.Forms.FormManagerReportSettings

        form.ShowDialog()
    End Sub

    Private Sub iconOtherDataSettings_MouseClick(sender As Object, e As MouseEventArgs) Handles iconOtherDataSettings.MouseClick
        ' On a left click, the tooltip already assigned to the icon is shown 10 pixels from the
        ' cursor for 10 seconds. It is hidden first so repeated clicks restart it.
        If e.Button = MouseButtons.Left Then
            Dim tControl = TryCast(sender, Control)

            If Not tControl Is Nothing Then
                Dim tToolTip As String = tipQuestion.GetToolTip(tControl)
                If Not String.IsNullOrEmpty(tToolTip) Then
                    tipQuestion.Hide(Me)
                    tipQuestion.Show(tToolTip, tControl, e.X + 10, e.Y + 10, 10000)
                End If
            End If
        End If
    End Sub

    Private Sub iconOtherDataSettings_MouseLeave(sender As Object, e As EventArgs) Handles iconOtherDataSettings.MouseLeave
        tipQuestion.Hide(Me)
    End Sub

    ''' <summary>
    ''' Takes the margin, accounts and file storage tabs out of the tab control. Their controls
    ''' remain on the form, and their values are still read and saved on OK.
    ''' </summary>
    Public Sub RemoveHiddenTabs()
        Me.tabProperties.Controls.Remove(Me.tabMargin)
        Me.tabProperties.Controls.Remove(Me.TabAccountsUsing)
        Me.tabProperties.Controls.Remove(Me.tabFileStorage)
    End Sub

    ''' <summary>
    ''' Hides controls that do not apply to the given procedure type; types not listed leave
    ''' everything visible. Hidden controls keep their loaded values and are still saved on OK.
    ''' </summary>
    Public Sub ApplyProcedureTypeVisibility(procedureType As ManagerProcedureType)
        Select Case procedureType
            Case ManagerProcedureType.ExternalManagementNew
                'для внешнего
                Me.cbGroupObjectsKM.Visible = False
                flpShowRequirement.Visible = False
                cbVAT.Visible = False
                Me.cbShowProcedureContinueHistory.Visible = False
                flpConsider.Visible = False
            Case ManagerProcedureType.ObservationNew, ManagerProcedureType.DebtRestructuring

                Me.cbGroupObjectsKM.Visible = False
                flpShowRequirement.Visible = False
                Me.cbVAT.Visible = False
                flpConsider.Visible = False
            Case ManagerProcedureType.PropertyRealization, ManagerProcedureType.DeceasedDebtor

                Me.cbGroupObjectsKM.Visible = False
                flpShowRequirement.Visible = False
                flpDisplay.Visible = False
                flpConsider.Visible = False
            Case ManagerProcedureType.CompetitiveProceedingsNew, ManagerProcedureType.AbsentDebtorNew

                cbGroupAccountCategory.Visible = False
                Me.cbGroupObjectsKM.Visible = False
                flpDisplay.Visible = False
                flpConsider.Visible = False
            Case ManagerProcedureType.Observation, ManagerProcedureType.ExternalManagement, ManagerProcedureType.CompetitiveProceedings, ManagerProcedureType.AbsentDebtor

                cbDashesInTablesReportAuIfEmpty.Visible = False
        End Select
    End Sub

    Private Sub lnkExcludeLivingeWage_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles linkInstruction.LinkClicked
        ' The URL is opened through the shell, so the system's default handler for links is used.
        Process.Start(Interop.Instruction.InstructionUrlHelper.GetUrl(Interop.Instruction.InstructionUrlIds.ManagerReport))
    End Sub

    Private Sub SetLinkAboutFont()
        ' The link caption describes the stored preview font as formatted by FontController.
        Me.linkReportPreviewFont.Text = GARTARO.Data.CS.CustomForms.Controllers.FontController.GetLinkText(Common.Settings.Instance.ReportPreviewFont)
    End Sub

    Private Sub lnkReportPreviewFont_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles linkReportPreviewFont.LinkClicked
        ' The chosen preview font goes to Settings.Instance immediately, before OK. Closing without
        ' OK puts the earlier font back, and only OK's Save writes it.
        Using f As New GARTARO.Data.CS.CustomForms.Forms.FormFontCustom(Common.Settings.Instance.ReportPreviewFont)
            If Not f.ShowDialog = DialogResult.OK Then
                Exit Sub
            End If
            ' The old font is captured only on the first change in this session. Example: Times,
            ' then Arial, then another font, and cancel restores Times.
            If Me._restoreReportPreviewFont Is Nothing Then
                Dim tOldFont = Common.Settings.Instance.ReportPreviewFont
                Me._restoreReportPreviewFont = Sub() Common.Settings.Instance.ReportPreviewFont = tOldFont
            End If
            ' Settings are updated before the link text is refreshed, because SetLinkAboutFont
            ' reads the font from Settings.
            Common.Settings.Instance.ReportPreviewFont = f.FontInfo
            Me.SetLinkAboutFont()
            ' Arial, the font other than the default Times New Roman, is reported under its own statistic section.
            If Common.Settings.Instance.ReportPreviewFont.FontType = Domain.ManagerReportPreview.CustomeFontType.Arial Then
                App.Analytics.CardIndex.DataMartStatisticSender.SendStatisticBySection(CStr(472))
            Else
                App.Analytics.CardIndex.DataMartStatisticSender.SendStatisticBySection(CStr(471))
            End If
        End Using
    End Sub

    Private Sub PropertiesForm_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles MyBase.FormClosed
        ' Without OK, the preview font chosen in this dialog is put back.
        If Me.DialogResult <> DialogResult.OK AndAlso Me._restoreReportPreviewFont IsNot Nothing Then
            Me._restoreReportPreviewFont()
        End If
        ' Cleared after every close, so a restore never carries over if this form instance is
        ' shown again.
        Me._restoreReportPreviewFont = Nothing
    End Sub
End Class
End Namespace
