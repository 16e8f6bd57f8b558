' A settings dialog that copies values from Settings.Instance into its controls on Load, validates
' the margin and proxy fields, and on OK writes every value back and calls Settings.Instance.Save.
' Each validation also starts a background internet check, and that check's completion handler,
' not the validation itself, has the last word on whether btnOk is enabled. Font family and size
' live in form fields until OK. The two cash-unit combos get their selection from their own
' binding sources. The report preview font is the exception: it is written to Settings at once,
' and FormClosed puts the old font back unless the dialog ended with OK.
Imports System.ComponentModel
Imports OBVEVO.Common

Namespace CreditorClaims
Partial Public Class FormProperties

    ''' <summary>
    ''' Working copy of the document font shown in txtGarnitura; it is changed by
    ''' btnChooseFont_Click and reaches Settings only in btnOk_Click.
    ''' </summary>
    Dim fontFamily As String
    Dim fontSize As Single

    ''' <summary>
    ''' Result of the latest finished connection check: True only when the worker raised no error
    ''' and VerifyingAccessLink returned True.
    ''' </summary>
    Dim isInternetExists As Boolean

    ''' <summary>
    ''' Replaced by a new instance on every check, so only the newest check is attached to the
    ''' form's handlers.
    ''' </summary>
    Private workerVerifyingAccessLink As New BackgroundWorker()
    ''' <summary>
    ''' One source per combo, each over its own list, so the legal and physical unit selections move
    ''' independently; btnOk_Click reads their Current items.
    ''' </summary>
    Private bsCashMeasureUnitLegal As BindingSource = Nothing
    Private bsCashMeasureUnitPhysical As BindingSource = Nothing
    ''' <summary>
    ''' The handlers are kept in fields so that the next check can detach them from the old worker
    ''' before creating a new one.
    ''' </summary>
    Private verifyingAccessLinkHandler As DoWorkEventHandler
    Private verifyingAccessLinkCompletedHandler As RunWorkerCompletedEventHandler
    ''' <summary>
    ''' The form owns the bitmap currently drawn in the indicator and disposes it when a new one
    ''' replaces it.
    ''' </summary>
    Private indicatorBitmap As Bitmap
    ''' <summary>
    ''' Set on the first accepted preview-font change and cleared in FormClosed; while it is
    ''' Nothing, no change is pending.
    ''' </summary>
    Private restoreReportPreviewFont As Action

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        Me.InitializeComponent()

        ' The log option is editable only for admins when Host.MaxDebtors is 0. A disabled box still
        ' loads and saves its stored value.
        If Launcher.Host.MaxDebtors = 0 Then
            Me.cbSaveLog.Enabled = WorkspaceState.IsAdmin
        Else
            Me.cbSaveLog.Enabled = False
        End If
        ' The form's caption is sent as the screen name.
        OBVEVO.Analytics.GoogleAnalytics.Instance().SendScreen(Me.Text)
    End Sub

    Private Sub OnLoad_EventProc(ByVal sender As Object, _
                              ByVal e As System.EventArgs) Handles MyBase.Load
        ' Filling the controls fires their change handlers, which already start connection checks;
        ' the check started here comes last, so its completion sets btnOk.
        Me.InitializeControls()
        Me.btnOk.Enabled = Me.ValidateControls(True)
    End Sub

    ''' <summary>
    ''' Selects by the tab page's Name, not its caption.
    ''' </summary>
    Public Sub SelectTab(ByVal tabName As String)
        Me.tabProperties.SelectTab(tabName)
    End Sub

#Region "Combo box initialization"
    ''' <summary>
    ''' Index 0 is the thousands entry (True) and index 1 the plain entry (False);
    ''' InitializeControls maps AIsUnitThousand True to Position 0 and False to Position 1, so the
    ''' order must stay as it is.
    ''' </summary>
    Private Function GetCashMeasureUnit() As List(Of KeyValuePair(Of String, Boolean))
        Dim textList As New List(Of KeyValuePair(Of String, Boolean))
        textList.Add(New KeyValuePair(Of String, Boolean)("тыс. руб.", True))
        textList.Add(New KeyValuePair(Of String, Boolean)("руб.", False))
        Return textList
    End Function

    ''' <summary>
    ''' A fresh list on each call keeps the two binding sources from sharing items.
    ''' </summary>
    Private Function GetCashMeasureUnitBindingSource() As BindingSource
        Dim cashMeasureUnits = Me.GetCashMeasureUnit
        Dim bs = New BindingSource
        bs.DataSource = cashMeasureUnits
        Return bs
    End Function

    ''' <summary>
    ''' The combo shows the Key text, and its Value is the Boolean. Because it is bound to the
    ''' BindingSource, choosing an item moves that source's Position, and btnOk_Click reads it
    ''' through Current.
    ''' </summary>
    Private Sub InitCashMeasureUnitCombobox(ByVal cmb As ComboBox, ByVal bs As BindingSource)
        cmb.ValueMember = "Value"
        cmb.DisplayMember = "Key"
        cmb.DataSource = bs
    End Sub
#End Region

    ''' <summary>
    ''' Setting Checked or Text here fires the Handles-wired events, so margin and proxy handlers
    ''' run (and start connection checks) while fields further down still hold designer values.
    ''' </summary>
    Private Sub InitializeControls()
        Me.cbAskBeforeExit.Checked = Settings.Instance.AAskBeforeExit
        Me.cbShowPanel.Checked = Settings.Instance.AShowPanel

        ' Both boxes reflect one setting in opposite directions; on OK only chkPostAddrForm2 is
        ' read back.
        Me.chkPostAddrForm1.Checked = Not Settings.Instance.ANewPostAddressForm
        Me.chkPostAddrForm2.Checked = Settings.Instance.ANewPostAddressForm
        Me.cbIntegrationPEP.Checked = Settings.Instance.AIntegrationPEP
        Me.cbSaveLog.Checked = Settings.Instance.ASaveLog
        Me.cbGenerateDocsInHtml.Checked = Settings.Instance.AGenerateDocsInHtml

        Me.txtMarginTop.Text = Settings.Instance.APageTop.ToString
        Me.txtMarginBottom.Text = Settings.Instance.APageBottom.ToString
        Me.txtMarginLeft.Text = Settings.Instance.APageLeft.ToString
        Me.txtMarginRight.Text = Settings.Instance.APageRight.ToString

        Me.txtMarginParagraph.Text = Settings.Instance.AParagraphMargin.ToString

        ' Only the button for the stored value is set to True; the other keeps its designer state.
        If Settings.Instance.AAdvGraphicView Then
            Me.rbtnAdvanced.Checked = True
        Else
            Me.rbtnStandart.Checked = True
        End If

        If Settings.Instance.ASomeContactInPackage Then
            Me.rbPackage.Checked = True
        Else
            Me.rbSingle.Checked = True
        End If

        Me.CheckBoxPrintSecretary.Checked = Settings.Instance.APrintSecretary
        Me.cbGroupAccountCategory.Checked = Settings.Instance.AGroupAccountCategory
        Me.cbGroupAward.Checked = Settings.Instance.AGroupAward
        Me.cbGroupCreditorCurClaim.Checked = Settings.Instance.AGroupCreditorCurClaim
        Me.cbGroupObjectsKM.Checked = Settings.Instance.AGroupObjectsKM
        Me.rbOrderByDate.Checked = Settings.Instance.AOrderByDateAccountTrans
        Me.rbOrderByAccount.Checked = Settings.Instance.AOrderByAccountTrans
        Me.rbOrderByCategory.Checked = Settings.Instance.AOrderByCategoryAccountTrans
        Me.cbRegistryOff.Checked = Settings.Instance.ARegistryOff
        Me.cbVAT.Checked = Settings.Instance.AVAT
        Me.cbTakeSoldPrice.Checked = Settings.Instance.TakeSoldPrice

        Me.bsCashMeasureUnitLegal = Me.GetCashMeasureUnitBindingSource
        ' Example: AIsUnitThousand = False gives Position 1, the plain entry, whose Value False is
        ' saved back unchanged if the user leaves it.
        Me.bsCashMeasureUnitLegal.Position = If(Settings.Instance.AIsUnitThousand, 0, 1)
        Me.bsCashMeasureUnitPhysical = Me.GetCashMeasureUnitBindingSource
        Me.bsCashMeasureUnitPhysical.Position = If(Settings.Instance.AIsUnitThousandPhysical, 0, 1)

        Me.InitCashMeasureUnitCombobox(Me.cmbIsUnitThousand, Me.bsCashMeasureUnitLegal)
        Me.InitCashMeasureUnitCombobox(Me.cmbIsUnitThousandPhysical, Me.bsCashMeasureUnitPhysical)

        Me.cbShowCreditorPercent.Checked = Settings.Instance.AShowCreditorPercentsInBulletins

        ' A value not listed here leaves every envelope button unchecked, and btnOk_Click then
        ' saves ManagerDeptor2Short.
        Select Case Settings.Instance.EnvelopeFrom
            Case Settings.EnvelopeFromEnum.Manager : Me.rbManager.Checked = True
            Case Settings.EnvelopeFromEnum.Deptor : Me.rbDeptor.Checked = True
            Case Settings.EnvelopeFromEnum.ManagerDeptor : Me.rbManagerDeptor.Checked = True
            Case Settings.EnvelopeFromEnum.DeptorManager : Me.rbDeptorManager.Checked = True
            Case Settings.EnvelopeFromEnum.ManagerDeptor2 : Me.rbManagerDeptor2.Checked = True
            Case Settings.EnvelopeFromEnum.ManagerDeptor2Short : Me.rbManagerDeptor2Short.Checked = True
            Case Settings.EnvelopeFromEnum.ManagerSRO : Me.rbManagerSRO.Checked = True
        End Select

        Me.fontFamily = Settings.Instance.AFontFamily
        Me.fontSize = Settings.Instance.AFontSize
        ' Displayed as "family, size", for example "Arial, 12".
        Me.txtGarnitura.Text = Me.fontFamily & ", " & Me.fontSize

        Me.cbAdvancedQueue1.Checked = Settings.Instance.AdvancedQueue1
        Me.cbAdvancedQueue2.Checked = Settings.Instance.AdvancedQueue2
        Me.cbAdvancedQueue3.Checked = Settings.Instance.AdvancedQueue3
        Me.cbAdvancedQueue4.Checked = Settings.Instance.AdvancedQueue4

        Me.cbShowProcedureContinueHistory.Checked = Settings.Instance.AShowProcedureContinueHistory
        ' Attached only after the stored value is loaded, so loading it does not send the
        ' "checked" statistic.
        AddHandler Me.cbShowProcedureContinueHistory.CheckedChanged, AddressOf cbShowProcedureContinueHistory_CheckedChanged

        Me.cbDashesInTablesReportAuIfEmpty.Checked = Settings.Instance.DashesInTablesReportAuIfEmpty

        Me.cbUseMorpher.Checked = Settings.Instance.AUseMorpher

        ' Setting these fires rbNoProxy_CheckedChanged or rbUseProxy_CheckedChanged, which
        ' validate and start a check before the proxy text boxes below are filled; the TextChanged
        ' events of those boxes then restart the check with the loaded values.
        Me.rbNoProxy.Checked = Not Settings.Instance.AUseProxy
        Me.rbManualProxy.Checked = Settings.Instance.AUseProxy

        Me.tbProxyServer.Text = Settings.Instance.AProxyServer
        Me.tbProxyPort.Text = CStr(Settings.Instance.AProxyPort)
        Me.tbProxyLogin.Text = Settings.Instance.AProxyLogin
        Me.mtbProxyPassword.Text = Settings.Instance.AProxyPassword

        Me.cbUseIE.Checked = Settings.Instance.AUseIE

        ' CheckedChanged fires only when the value differs from the current one, so
        ' btnSelectProgram keeps its designer Enabled state when the stored value equals the
        ' designer value.
        Me.cbUseOtherProgram.Checked = Settings.Instance.AUseOtherProgramForDoc
        Me.cbSaveDocumentInDocumentArchive.Checked = Settings.Instance.SaveDocumentInDocumentArchive
        Me.tbProgramPath.Text = Settings.Instance.AOtherProgramPath

        Me.cbConsiderTransferAccountTransactionInTotalSum.Checked = Settings.Instance.AConsiderTransferAccountTransactionsInTotalSum

        Me.cbShowInitialSaldo.Checked = Settings.Instance.AShowInitialSaldo

        Me.cbUseOldPacketRequest.Checked = Settings.Instance.UseOldPacketRequest

        Me.InitializeRtk()
    End Sub

    ''' <summary>
    ''' Starts an asynchronous connection check with the proxy values currently in the form.
    ''' okEnabled is the field-validation result, which the completion handler applies to btnOk;
    ''' when keepOkDisabled is True, btnOk is left alone throughout.
    ''' </summary>
    Private Sub VerifyingAccessLinkByToggleNetSetting(ByVal okEnabled As Boolean, ByVal keepOkDisabled As Boolean)
        Me.workerVerifyingAccessLink.WorkerSupportsCancellation = True

        ' Detaching first means a still-running earlier check can no longer update the indicator
        ' or btnOk when it finishes.
        RemoveHandler Me.workerVerifyingAccessLink.DoWork, Me.verifyingAccessLinkHandler
        RemoveHandler Me.workerVerifyingAccessLink.RunWorkerCompleted, Me.verifyingAccessLinkCompletedHandler
        Me.workerVerifyingAccessLink.Dispose()

        Me.workerVerifyingAccessLink = New BackgroundWorker()

        ' With a manual proxy, OK stays off until the check confirms the connection.
        If Me.rbManualProxy.Checked AndAlso Not keepOkDisabled Then
            Me.btnOk.Enabled = False
        End If
        ' The indicator shows the progress image until the completion handler redraws it.
        Me.ShowChangeInInternetSettings()
        ' The control values are read into locals on the UI thread so the background lambda never
        ' touches the controls.
        Dim useProxy As Boolean = Me.rbManualProxy.Checked
        Dim proxyServer As String = Me.tbProxyServer.Text.Trim
        Dim proxyPort As String = Me.tbProxyPort.Text.Trim
        Dim proxyLogin As String = Me.tbProxyLogin.Text.Trim
        Dim proxyPassword As String = Me.mtbProxyPassword.Text
        Me.verifyingAccessLinkHandler = Sub(sender As Object, e As DoWorkEventArgs)
                                            ' Runs on a worker thread; its Boolean result travels
                                            ' to the completion handler through e.Result.
                                            e.Result = Settings.VerifyingAccessLink(useProxy, proxyServer, proxyPort, proxyLogin, proxyPassword, "")
                                        End Sub
        AddHandler Me.workerVerifyingAccessLink.DoWork, Me.verifyingAccessLinkHandler

        Me.verifyingAccessLinkCompletedHandler = Sub(sender As Object, e As RunWorkerCompletedEventArgs)
                                                     ' An exception in VerifyingAccessLink surfaces as
                                                     ' e.Error and counts the same as a False result.
                                                     Me.isInternetExists = e.Error Is Nothing AndAlso CBool(e.Result)
                                                     If Not Me.isInternetExists Then
                                                         Me.ShowNonNetSettingsMessage()
                                                         ' Example with valid margins: with a manual proxy
                                                         ' and no connection, OK stays off; with no proxy and
                                                         ' no connection, OK becomes okEnabled (True), so the
                                                         ' settings can still be saved offline.
                                                         If Me.rbManualProxy.Checked AndAlso Not keepOkDisabled Then
                                                             Me.btnOk.Enabled = False
                                                         ElseIf Not keepOkDisabled Then
                                                             Me.btnOk.Enabled = okEnabled
                                                         End If
                                                     Else
                                                         Me.ShowYesNetSettingsMessage()
                                                         If Not keepOkDisabled Then
                                                             Me.btnOk.Enabled = okEnabled
                                                         End If
                                                     End If
                                                 End Sub
        AddHandler Me.workerVerifyingAccessLink.RunWorkerCompleted, Me.verifyingAccessLinkCompletedHandler

        Me.workerVerifyingAccessLink.RunWorkerAsync(Me)
    End Sub

    ''' <summary>
    ''' Margins must parse as doubles from 0 to 15, the paragraph indent as an integer from 0 to 30,
    ''' and the port as any integer. Every call in this file passes True, so every call also lets
    ''' the connection check set btnOk.
    ''' </summary>
    Private Function ValidateControls(ByVal fromConstructor As Boolean) As Boolean
        Dim valCntx As New OBVEVO.Common.Validation.ValidationContext(Me.tipValidation)
        valCntx.ValidateDouble(Me.txtMarginTop, 0.0, 15.0)
        valCntx.ValidateDouble(Me.txtMarginBottom, 0.0, 15.0)
        valCntx.ValidateDouble(Me.txtMarginLeft, 0.0, 15.0)
        valCntx.ValidateDouble(Me.txtMarginRight, 0.0, 15.0)
        valCntx.ValidateInteger(Me.txtMarginParagraph, 0, 30)
        valCntx.ValidateInteger(Me.tbProxyPort, Integer.MinValue, Integer.MaxValue)

        ' This passes Not fromConstructor as keepOkDisabled, so with True the completed handler
        ' decides btnOk from the connection result.
        Me.VerifyingAccessLinkByToggleNetSetting(valCntx.Validated, Not fromConstructor)

        ' Reflects only the field checks; the connection result arrives later through the
        ' completion handler.
        Return valCntx.Validated
    End Function

    ''' <summary>
    ''' Every keystroke in a margin or paragraph field restarts the connection check.
    ''' </summary>
    Private Sub ctl_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMarginParagraph.TextChanged, txtMarginRight.TextChanged, txtMarginLeft.TextChanged, txtMarginBottom.TextChanged, txtMarginTop.TextChanged
        ' A manual proxy keeps OK off until the connection check's completion sets it.
        Me.btnOk.Enabled = Me.ValidateControls(True) AndAlso Not Me.rbManualProxy.Checked
    End Sub

    Private Sub ctl_ValueChangedWithoutValidationValues(ByVal sender As Object, ByVal e As System.EventArgs) Handles mtbProxyPassword.TextChanged, tbProxyLogin.TextChanged, tbProxyPort.TextChanged, tbProxyServer.TextChanged
        ' The return value is discarded, so for proxy fields btnOk is set only by the check's
        ' completion handler.
        Me.ValidateControls(True)
    End Sub

    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        Me.Cursor = Cursors.WaitCursor
        Try
            ' The field checks keep OK disabled while a margin does not parse; each value is
            ' rounded to two decimals, for example 1.256 becomes 1.26.
            Dim top As Double = Math.Round(Double.Parse(Me.txtMarginTop.Text), 2)
            Dim bottom As Double = Math.Round(Double.Parse(Me.txtMarginBottom.Text), 2)
            Dim left As Double = Math.Round(Double.Parse(Me.txtMarginLeft.Text), 2)
            Dim right As Double = Math.Round(Double.Parse(Me.txtMarginRight.Text), 2)
            Dim marginParapgraph As Integer
            ' A failed parse keeps the stored indent instead of aborting the save.
            Try
                marginParapgraph = Integer.Parse(Me.txtMarginParagraph.Text)
            Catch ex As Exception
                marginParapgraph = Settings.Instance.AParagraphMargin
            End Try

            ' Must run before AGroupObjectsKM is overwritten below, because it compares the old
            ' setting with the checkbox.
            Me.SaveOccurenseIsGroupObjectsKM()

            Settings.Instance.APageTop = top
            Settings.Instance.APageBottom = bottom
            Settings.Instance.APageLeft = left
            Settings.Instance.APageRight = right
            Settings.Instance.AParagraphMargin = marginParapgraph
            Settings.Instance.AFontFamily = Me.fontFamily
            ' The size comes either from Settings or from the chooser, which rounds it to a whole
            ' number and clamps it to 5..50.
            Settings.Instance.AFontSize = CInt(Me.fontSize)

            Settings.Instance.AAskBeforeExit = Me.cbAskBeforeExit.Checked
            Settings.Instance.AShowPanel = Me.cbShowPanel.Checked


            Settings.Instance.ANewPostAddressForm = Me.chkPostAddrForm2.Checked
            Settings.Instance.APrintSecretary = Me.CheckBoxPrintSecretary.Checked
            Settings.Instance.AGroupAccountCategory = Me.cbGroupAccountCategory.Checked
            Settings.Instance.AGroupAward = Me.cbGroupAward.Checked
            Settings.Instance.AGroupCreditorCurClaim = Me.cbGroupCreditorCurClaim.Checked
            Settings.Instance.AGroupObjectsKM = Me.cbGroupObjectsKM.Checked
            Settings.Instance.ARegistryOff = Me.cbRegistryOff.Checked
            Settings.Instance.AVAT = Me.cbVAT.Checked
            Settings.Instance.AAdvGraphicView = Me.rbtnAdvanced.Checked
            Settings.Instance.ASomeContactInPackage = Me.rbPackage.Checked

            Settings.Instance.AOrderByDateAccountTrans = Me.rbOrderByDate.Checked
            Settings.Instance.AOrderByAccountTrans = Me.rbOrderByAccount.Checked
            Settings.Instance.AOrderByCategoryAccountTrans = Me.rbOrderByCategory.Checked

            ' Current is the KeyValuePair the combo has selected; its Boolean Value is the saved
            ' flag.
            Settings.Instance.AIsUnitThousand = CType(Me.bsCashMeasureUnitLegal.Current, KeyValuePair(Of String, Boolean)).Value
            Settings.Instance.AIsUnitThousandPhysical = CType(Me.bsCashMeasureUnitPhysical.Current, KeyValuePair(Of String, Boolean)).Value
            Settings.Instance.AShowCreditorPercentsInBulletins = Me.cbShowCreditorPercent.Checked
            Settings.Instance.TakeSoldPrice = Me.cbTakeSoldPrice.Checked


            Settings.Instance.AIntegrationPEP = Me.cbIntegrationPEP.Checked
            Settings.Instance.ASaveLog = Me.cbSaveLog.Checked
            Settings.Instance.AGenerateDocsInHtml = Me.cbGenerateDocsInHtml.Checked
            ' The checks run in a fixed order, and the Else branch catches ManagerDeptor2Short and
            ' also the case where no envelope button is checked.
            If Me.rbManager.Checked Then
                Settings.Instance.EnvelopeFrom = Settings.EnvelopeFromEnum.Manager
            ElseIf Me.rbDeptor.Checked Then
                Settings.Instance.EnvelopeFrom = Settings.EnvelopeFromEnum.Deptor
            ElseIf Me.rbManagerDeptor.Checked Then
                Settings.Instance.EnvelopeFrom = Settings.EnvelopeFromEnum.ManagerDeptor
            ElseIf Me.rbDeptorManager.Checked Then
                Settings.Instance.EnvelopeFrom = Settings.EnvelopeFromEnum.DeptorManager
            ElseIf Me.rbManagerDeptor2.Checked Then
                Settings.Instance.EnvelopeFrom = Settings.EnvelopeFromEnum.ManagerDeptor2
            ElseIf Me.rbManagerSRO.Checked Then
                Settings.Instance.EnvelopeFrom = Settings.EnvelopeFromEnum.ManagerSRO
            Else
                Settings.Instance.EnvelopeFrom = Settings.EnvelopeFromEnum.ManagerDeptor2Short
            End If

            Settings.Instance.AdvancedQueue1 = Me.cbAdvancedQueue1.Checked
            Settings.Instance.AdvancedQueue2 = Me.cbAdvancedQueue2.Checked
            Settings.Instance.AdvancedQueue3 = Me.cbAdvancedQueue3.Checked
            Settings.Instance.AdvancedQueue4 = Me.cbAdvancedQueue4.Checked

            Settings.Instance.AShowProcedureContinueHistory = Me.cbShowProcedureContinueHistory.Checked
            Settings.Instance.DashesInTablesReportAuIfEmpty = Me.cbDashesInTablesReportAuIfEmpty.Checked

            Settings.Instance.AUseMorpher = Me.cbUseMorpher.Checked

            Settings.Instance.AUseProxy = Not Me.rbNoProxy.Checked
            ' The proxy details are written only when a proxy is used, so choosing no proxy leaves
            ' the earlier stored details in place; the port text already passed the integer check.
            If Settings.Instance.AUseProxy Then
                Settings.Instance.AProxyServer = Me.tbProxyServer.Text.Trim
                Settings.Instance.AProxyPort = CInt(Me.tbProxyPort.Text.Trim)
                Settings.Instance.AProxyLogin = Me.tbProxyLogin.Text.Trim
                Settings.Instance.AProxyPassword = Me.mtbProxyPassword.Text
            End If

            Settings.Instance.AUseIE = Me.cbUseIE.Checked
            Settings.Instance.AOtherProgramPath = Me.tbProgramPath.Text
            Settings.Instance.AUseOtherProgramForDoc = Me.cbUseOtherProgram.Checked
            Settings.Instance.SaveDocumentInDocumentArchive = Me.cbSaveDocumentInDocumentArchive.Checked

            ' The statistic is sent only when the setting goes from off to on, which is why the
            ' comparison must come before the assignment below.
            If Not Settings.Instance.AConsiderTransferAccountTransactionsInTotalSum AndAlso _
                    Me.cbConsiderTransferAccountTransactionInTotalSum.Checked Then
                Me.SendStatisticToDatamart(Interop.Datamart.DMStatisticSections.FormPropertiesConsiderTransfersInTotalSums)
            End If
            Settings.Instance.AConsiderTransferAccountTransactionsInTotalSum = Me.cbConsiderTransferAccountTransactionInTotalSum.Checked
            Settings.Instance.AShowInitialSaldo = Me.cbShowInitialSaldo.Checked

            Settings.Instance.UseOldPacketRequest = Me.cbUseOldPacketRequest.Checked

            ' Writes everything set above in one call, including a preview font changed earlier in
            ' this dialog.
            Settings.Instance.Save()
        Finally
            Me.Cursor = Cursors.Default
        End Try
        ' Reached only if every step above finished without an exception; FormClosed reads this
        ' value to decide whether to keep the preview font.
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

    Private Sub SaveOccurenseIsGroupObjectsKM()
        ' Sent only when grouping was on and the user turned it off.
        If Settings.Instance.AGroupObjectsKM AndAlso Not Me.cbGroupObjectsKM.Checked Then
            Me.SendStatisticToDatamart(Interop.Datamart.DMStatisticSections.UncheckingCheckboxObjectsBankruptcyEstateOneGroup)
        End If
    End Sub

    Private Sub SendStatisticToDatamart(ByVal code As Interop.Datamart.DMStatisticSections)
        ' The shared controller instance is cast to MainController, so the call raises an
        ' InvalidCastException if the instance is of another type.
        CType(OBVEVO.UIBase.AMABaseController.Instance, MainController).DoSendStatisticToDatamart(code, Nothing)
    End Sub

    Private Sub btnChooseFont_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnChooseFont.Click

        ' Preselects the current working font in the dialog.
        Dim fnt As Font = New Font(Me.fontFamily, Me.fontSize)
        Me.dlgChooseFont.Font = fnt
        Me.dlgChooseFont.FontMustExist = True
        Me.dlgChooseFont.ShowColor = False
        Me.dlgChooseFont.ShowEffects = False
        Me.dlgChooseFont.ShowApply = False

        If Me.dlgChooseFont.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            Me.fontFamily = Me.dlgChooseFont.Font.Name
            ' The size is rounded to whole points and clamped to 5..50; for example 72 becomes 50,
            ' and 10.5 rounds to 10 because Math.Round rounds halves to even by default.
            Me.fontSize = CSng(Math.Round(Me.dlgChooseFont.Font.SizeInPoints))
            If Me.fontSize > 50 Then Me.fontSize = 50
            If Me.fontSize < 5 Then Me.fontSize = 5

            Me.txtGarnitura.Text = Me.fontFamily & ", " & Me.fontSize

        End If
        ' Disposes the font built for preselection, whether or not the dialog was confirmed.
        fnt.Dispose()

    End Sub

    ''' <summary>
    ''' True enables the proxy fields (manual proxy) and False disables them; the check that follows
    ''' picks up the new mode.
    ''' </summary>
    Private Sub SwitchProxyControlsByCheckedStateRbNoProxy(ByVal checked As Boolean)
        Me.tbProxyServer.Enabled = checked
        Me.tbProxyPort.Enabled = checked
        Me.tbProxyLogin.Enabled = checked
        Me.mtbProxyPassword.Enabled = checked
        Me.ValidateControls(True)
    End Sub

    Private Sub rbNoProxy_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbNoProxy.CheckedChanged
        ' CheckedChanged fires on both buttons of the pair, and acting only on the button that
        ' became checked means one switch runs once.
        If (Me.rbNoProxy.Checked) Then
            SwitchProxyControlsByCheckedStateRbNoProxy(False)
        End If
    End Sub

    Private Sub rbUseProxy_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbManualProxy.CheckedChanged
        If (Me.rbManualProxy.Checked) Then
            SwitchProxyControlsByCheckedStateRbNoProxy(True)
        End If
    End Sub

    Private Sub ShowNonNetSettingsMessage()
        ' The new bitmap is assigned before the old one is disposed, so the picture box never
        ' holds a disposed image.
        Dim oldBitmap As Bitmap = Me.indicatorBitmap
        Me.indicatorBitmap = New Bitmap(pictureBoxInternetIndicator.ClientSize.Width, pictureBoxInternetIndicator.ClientSize.Height)
        Me.pictureBoxInternetIndicator.Image = Me.indicatorBitmap
        If oldBitmap IsNot Nothing Then oldBitmap.Dispose()
        ' Fills the whole client area with a red circle, the no-connection state.
        Using graphic = Graphics.FromImage(pictureBoxInternetIndicator.Image), brush As New SolidBrush(Color.Red)
            graphic.PixelOffsetMode = System.Drawing.Drawing2D.PixelOffsetMode.HighQuality
            graphic.FillEllipse(brush, 0, 0, pictureBoxInternetIndicator.ClientSize.Width, pictureBoxInternetIndicator.ClientSize.Height)
        End Using
        Me.labelInternetIndicator.Text = "Нет соединения с интернетом"
    End Sub

    Private Sub ShowYesNetSettingsMessage()
        Dim oldBitmap As Bitmap = Me.indicatorBitmap
        Me.indicatorBitmap = New Bitmap(pictureBoxInternetIndicator.ClientSize.Width, pictureBoxInternetIndicator.ClientSize.Height)
        Me.pictureBoxInternetIndicator.Image = Me.indicatorBitmap
        If oldBitmap IsNot Nothing Then oldBitmap.Dispose()
        ' Same drawing as the no-connection case, in green.
        Using graphic = Graphics.FromImage(pictureBoxInternetIndicator.Image), brush As New SolidBrush(Color.LimeGreen)
            graphic.PixelOffsetMode = System.Drawing.Drawing2D.PixelOffsetMode.HighQuality
            graphic.FillEllipse(brush, 0, 0, pictureBoxInternetIndicator.ClientSize.Width, pictureBoxInternetIndicator.ClientSize.Height)
        End Using
        Me.labelInternetIndicator.Text = "Есть соединение с интернетом"
    End Sub

    Private Sub ShowChangeInInternetSettings()
        ' The progress image replaces the displayed bitmap, but indicatorBitmap keeps its
        ' reference and is disposed on the next redraw.
        Me.pictureBoxInternetIndicator.Image = OBVEVO.UIBase.IconList.GetImage("LoadBarMini.gif")
        Me.labelInternetIndicator.Text = "Идёт проверка соединения с интернетом"
    End Sub

    Private Sub btnSelectProgram_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles btnSelectProgram.Click
        Using openFileDialog As OpenFileDialog = New OpenFileDialog
            ' Any chosen file path is accepted as it is; nothing is checked here.
            If openFileDialog.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                Me.tbProgramPath.Text = openFileDialog.FileName
            End If
        End Using
    End Sub

    Private Sub cbUseOtherProgram_CheckedChanged(ByVal sender As System.Object, ByVal e As EventArgs) Handles cbUseOtherProgram.CheckedChanged
        ' Picking a program is possible only while the option is on.
        Me.btnSelectProgram.Enabled = Me.cbUseOtherProgram.Checked
    End Sub

    Private Sub cbShowProcedureContinueHistory_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Counts only switching the option on; switching it off sends nothing.
        If Me.cbShowProcedureContinueHistory.Checked Then
            CType(OBVEVO.UIBase.AMABaseController.Instance, MainController).DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.FormPropertiesShowProcedureContinueHistoryChecked, Nothing)
        End If
    End Sub

#Region "lnkShowManagerReportSettings"
    Private Sub lnkShowManagerReportSettings_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkShowManagerReportSettings.LinkClicked
        ' A separate modal dialog, disposed when closed; nothing from it is read here.
        Using form = New GARTARO.Data.CS.ManagerProcedure.Report.Forms.FormManagerReportSettings()
            form.ShowDialog()
        End Using
    End Sub

    Private Sub iconOtherDataSettings_MouseClick(sender As Object, e As MouseEventArgs) Handles iconOtherDataSettings.MouseClick
        If e.Button = System.Windows.Forms.MouseButtons.Left Then
            'надо вручную считать координаты и показывать подсказку
            Dim senderControl = TryCast(sender, Control)
            If senderControl Is Nothing Then Exit Sub
            ' The text comes from the ToolTip's own registration on the clicked control; without
            ' one, nothing is shown.
            Dim tipText As String = Me.tipQuestion.GetToolTip(senderControl)
            If String.IsNullOrEmpty(tipText) Then Exit Sub
            ' Hiding first restarts the tip at the new click point, 10 pixels from the cursor, for
            ' 10 seconds.
            Me.tipQuestion.Hide(Me)
            Me.tipQuestion.Show(tipText, senderControl, e.X + 10, e.Y + 10, 10000)
        End If
    End Sub

    Private Sub iconOtherDataSettings_MouseLeave(sender As Object, e As EventArgs) Handles iconOtherDataSettings.MouseLeave
        ' Leaving the icon removes the tip at once instead of waiting for its timeout.
        Me.tipQuestion.Hide(Me)
    End Sub

#End Region

    ''' <summary>
    ''' Removes three tab pages from the TabControl of this form instance; they stay gone until a
    ''' new form is built.
    ''' </summary>
    Public Sub RemoveHiddenTabs()
        Me.tabProperties.Controls.Remove(Me.tabMargin)
        Me.tabProperties.Controls.Remove(Me.TabAccountsUsing)
        Me.tabProperties.Controls.Remove(Me.tabFileStorage)
    End Sub

    Private Sub lnkExcludeLivingExpenseFromMassie_OnLinkClicked(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs) Handles linkInstruction.LinkClicked
        ' Opens the instruction address through the shell's default handler.
        Process.Start(Interop.Instruction.InstructionUrlHelper.GetUrl(Interop.Instruction.InstructionUrlIds.LivingExpenseTable))
    End Sub

#Region "linkReportPreviewFont"
    Private Sub InitializeRtk()
        ' Refreshes the link caption from the preview font currently in Settings.
        linkReportPreviewFont.Text = GARTARO.Data.CS.CustomForms.Controllers.FontController.GetLinkText(Settings.Instance.ReportPreviewFont)
    End Sub

    ''' <summary>
    ''' The preview font goes into Settings.Instance immediately, not on OK. Closing without OK
    ''' puts the earlier font back, and it reaches disk only with a later Save.
    ''' </summary>
    Private Sub linkReportRtkFont_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles linkReportPreviewFont.LinkClicked
        Using form = New GARTARO.Data.CS.CustomForms.Forms.FormFontCustom(Settings.Instance.ReportPreviewFont)
            If form.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then Exit Sub
            ' The restore action is captured only on the first accepted change, so it holds the
            ' font in force before this dialog changed anything, however many times the user
            ' changes it.
            If Me.restoreReportPreviewFont Is Nothing Then
                Dim oldFont = Settings.Instance.ReportPreviewFont
                Me.restoreReportPreviewFont = Sub() Settings.Instance.ReportPreviewFont = oldFont
            End If
            Settings.Instance.ReportPreviewFont = form.FontInfo

            Me.InitializeRtk()
            ' One statistic name is sent for Arial and another for any other font type; Exit Sub
            ' still disposes the dialog through Using.
            If Settings.Instance.ReportPreviewFont.FontType = OBVEVO.Domain.ManagerReportPreview.CustomeFontType.Arial Then
                Global.Addresses.DataMartStatistic.SendStatisticByName(CStr(472))
                Exit Sub
            End If
            Global.Addresses.DataMartStatistic.SendStatisticByName(CStr(471))
        End Using
    End Sub

    Private Sub FormProperties_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles MyBase.FormClosed
        ' Without OK, the preview font in Settings is put back to its value before the first
        ' change.
        If Me.DialogResult <> System.Windows.Forms.DialogResult.OK AndAlso Me.restoreReportPreviewFont IsNot Nothing Then
            Me.restoreReportPreviewFont()
        End If
        ' Cleared in every case, so a later change captures a fresh original.
        Me.restoreReportPreviewFont = Nothing
    End Sub
#End Region

End Class
End Namespace
