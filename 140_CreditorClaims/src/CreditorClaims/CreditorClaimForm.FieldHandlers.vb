' Handles the creditor claim form's user actions: opening linked dialogs, checking permissions,
' keeping date fields in step and splitting or formatting the claim sum. Several handlers first
' save the current claim with SaveClaimRecord, refresh the EFRSB demands, hide this form and open
' a follow-up form modal to the main window, then close this one with OK. The flags
' ReasonDateAutoFilled, DateInInvalid and ClaimDateInvalid are shared by the reason-date and
' date-in handlers. They decide whether a change to the reason date is copied into the inclusion
' date. UpdateButtonsEnabled runs after every date change, so ValidateInputs keeps the OK and
' follow-up buttons in step with the inputs.
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports GARTARO.AutomationEFRSB.Controllers
Imports GARTARO.AutomationEFRSB.Forms
Imports GARTARO.AutomationEFRSB.Models
Imports GARTARO.Common.CS
Imports GARTARO.UserPermission
Imports Interop.Datamart
Imports log4net
Imports Newtonsoft.Json
Imports OBVEVO.Common
Imports OBVEVO.CreditorRegistry.Models
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.UIBase
Imports OBVEVO.WebForms.Interfaces.BrowsersExternal.Creditor

Namespace CreditorClaims
Partial Public Class CreditorClaimForm
    Inherits System.Windows.Forms.Form
    Implements IExternalCreditor

    Private Sub OpenEfrsbMessage(isInclusion As Boolean)
        ' The model is loaded from the inclusion or receipt demand row, or created empty, so the
        ' dialog opens pre-filled when a message was already recorded.
        Dim messageModel As DataAboutMessageEfrsbModel = DataAboutMessageEfrsbController.GetDataFromRowOrNew(GetDemandRow(isInclusion), GetRegistryDS, isInclusion)
        Dim postMessage As New Global.Approvals.EfrsbMessagePoster() With {
            .BridgeCreditorRegistryDS = GetRegistryDS,
            .ManProcId = ProcedureRow.manproc_id
        }
        ' Dialog settings depend on the licence support end date, which lets the message form
        ' limit what it offers.
        Dim formSettings As FormDataAboutMessageEfrsb.FormDataAboutMessageEfrsbSetting = DataAboutMessageEfrsbController.GetFormSettingsByCreditorClaim(WorkspaceState.MaxSupportDate, GetRegistryDS)
        Dim result As DataAboutMessageEfrsbModel = DataAboutMessageEfrsbController.OpenFormDataAboutMessageEfrsb(messageModel, postMessage, formSettings, Me)

        ' A Nothing result means the dialog was dismissed, and then nothing is saved.
        If result IsNot Nothing Then
            SaveEfrsbDemand(isInclusion, result)
            ' Statistics are sent only when a real message was recorded: a non-empty number, or a
            ' date that is set and not Date.MinValue. A result with an empty number and MinValue
            ' as its date saves the demand but sends no statistic.
            If Not String.IsNullOrEmpty(result.MessageNumber) OrElse (result.MessageDate.HasValue AndAlso result.MessageDate <> Date.MinValue) Then
                SendDatamartStatistic(If(isInclusion, DMStatisticSections.FilingEfrsbMessageInclusionClaim, DMStatisticSections.FilingEfrsbMessageReceivingClaim))
            End If
        End If
    End Sub

    Private Sub OnCreditorLinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles linkEditContact.LinkClicked
        Dim id As Guid

        ' In enterprise mode, editing a contact needs the employer Update right. If the check
        ' itself throws, the error is only logged and the edit goes ahead.
        Try
            If Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Update) Then
                Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
                Return
            End If
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
        End Try

        ' The contact id comes from the link's Tag when present, otherwise from the first claim
        ' row's contact. If neither exists, id stays empty and no editor opens.
        If DirectCast(linkCreditor, Control).Tag Is Nothing Then
            If Not _creditorRegistryData.CreditorClaim(0).Is_contact_idNull Then
                id = _creditorRegistryData.CreditorClaim(0)._contact_id
            End If
        Else
            id = New Guid(DirectCast(linkCreditor, Control).Tag.ToString)
        End If

        ' The id is declared as a Guid, so comparing it with Nothing checks against Guid.Empty;
        ' both tests reject an unset id.
        If id <> Nothing AndAlso id <> System.Guid.Empty Then
            ' After a confirmed edit, co-owner editing is left alone; otherwise the creditor is
            ' re-read so the link shows its current name.
            If New ContactEditForm(id).ShowDialog() = Windows.Forms.DialogResult.OK AndAlso Not IsCoOwnerEdit Then
                ContactId = id

                UcCreditor1.NavigateToIndex()

                Dim contactRow As ContactDS.ContactRow = ContactBO.GetById(ContactId, Nothing).Contact(0)

                ' The short name is preferred; the full contact name is the fallback when the
                ' short name is null or empty.
                If contactRow.IsshortnameNull OrElse String.IsNullOrEmpty(contactRow.shortname) Then
                    linkCreditor.txtText.Text = contactRow.ContactFullName
                Else
                    linkCreditor.txtText.Text = contactRow.shortname
                End If
            End If
        End If
    End Sub

    Private Sub OnOpenRegisteredClaim(sender As Object, e As EventArgs) Handles btnAddCurrentCreditorClaim.Click
        Dim state As ItemState

        Try
            ' Creating a follow-up claim needs the employer Create right. On refusal the button's
            ' DialogResult is set to Cancel, so the click does not close the form with a result.
            If Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Create) Then
                Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
                btnAddCurrentCreditorClaim.DialogResult = DialogResult.Cancel
                Return
            End If
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
        End Try

        ' A read-only procedure blocks the action entirely. A warning state only shows a message
        ' and then continues.
        state = LicenseManager.GetProcedureState(ClaimId2)
        If state = ItemState.ReadOnlyState Then
            Call New ProcedureReadonlyDialog().Show(Me)
            Exit Sub
        End If
        If state = ItemState.WarningState Then
            Alert.Warning(Me, Settings.Instance.ProcedureWarningOnlyMessage)
        End If

        ' The claim is saved before the queue form opens, so the new form receives the stored
        ' claim ids along with the current field values.
        Dim id As Guid = SaveClaimRecord(False)
        RefreshEfrsbDemands(id)

        Me.Hide()

        Dim frm2 As New SelectQueueForm(ClaimId2, IsFourthPriority, GetSelectedContactId(), ClaimId, cbInclude.Checked, mtbDateIn.Text, BuildReasonText(), mtbClaimDate.Text, BuildDocumentText(), mtbReceiptDate.Text, True)

        ' Activating the main form first makes it the visible owner while this form is hidden.
        MainController.AMAState.MainForm.Activate()

        frm2.ShowDialog(MainController.AMAState.MainForm)
        frm2.Dispose()

        ' This form closes with OK after the queue form returns, whatever that form's own result
        ' was.
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub OnTabMainSelectedIndexChanged(sender As Object, e As EventArgs) Handles tabMain.SelectedIndexChanged

        ' Returning to the General tab reloads the creditor chosen in the search control and
        ' re-validates, unless co-owners are being edited. Focus moves to the link's open button
        ' when no creditor name is shown.
        If Not IsCoOwnerEdit AndAlso tabMain.SelectedTab Is tbpGeneral Then
            LoadCreditorFromJson()
            ValidateInputs()
            If String.IsNullOrEmpty(linkCreditor.txtText.Text) Then
                linkCreditor.lnkOpen.Focus()
            End If
        End If

        If tabMain.SelectedTab Is tbpComment Then
            txtComment.Select()
        End If

        ' IsPawnStatisticSent makes the pawn-tab statistic go out at most once per form instance.
        If tabMain.SelectedTab Is tbpPawn AndAlso Not IsPawnStatisticSent Then
            IsPawnStatisticSent = True
            DirectCast(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.CreditorClaimPawnTab, Nothing)
        End If
    End Sub

    Private Sub LoadCreditorFromJson()
        Dim content As String = UcCreditor1.Content
        ' The JSON is read once as a dictionary only to inspect the "Тип" key, then read again
        ' into the matching creditor class.
        Dim values As Dictionary(Of String, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(content)

        If values.ContainsKey("Тип") Then
            ' The value "natural" selects the КредиторФЛ shape; any other value selects
            ' КредиторЮЛ.
            If values("Тип").ToString() = "natural" Then
                _creditor = JsonConvert.DeserializeObject(Of КредиторФЛ)(content)
            Else
                _creditor = JsonConvert.DeserializeObject(Of КредиторЮЛ)(content)
            End If

            ' An empty view name, or the control's placeholder prompt text, means nothing was
            ' chosen, so _creditor is cleared and the link is left as it was.
            If String.IsNullOrEmpty(_creditor.ViewName) OrElse _creditor.ViewName = "Введите наименование, ИНН или ОГРН" Then
                _creditor = Nothing
                Return
            End If

            ' A creditor without a contact id is passed to the link as Guid.Empty rather than
            ' Nothing.
            linkCreditor.SetValue(_creditor.ViewName, If(_creditor.ContactId.HasValue, _creditor.ContactId, New Guid?(Guid.Empty)))
            Return
        End If

        ' JSON without a "Тип" key also leaves no creditor selected.
        _creditor = Nothing
    End Sub

    Private Sub OnReasonLeave(sender As Object, e As EventArgs) Handles cbReason.SelectedIndexChanged
        ' The Focused check limits this to changes the user makes, so setting the reason in code
        ' does not trigger the auto-fill below.
        If CType(sender, ComboBox).Focused Then
            If (Not String.IsNullOrEmpty(cbReason.Text)) Then
                cbInclude.Checked = True
            End If

            ' An invalid reason date is filled with today's date. ReasonDateAutoFilled stays False
            ' while the text is set, so the TextChanged handler fired by that assignment does not
            ' copy the date into the inclusion date; later edits of the reason date are copied.
            If Not Validation.ValidationContext.DateIsValid(mtbDateIncludeReason, False) Then
                ReasonDateAutoFilled = False
                DateInInvalid = Validation.ValidationContext.DateIsValid(mtbDateIn, False)
                ClaimDateInvalid = Validation.ValidationContext.DateIsValid(mtbClaimDate, False)
                mtbDateIncludeReason.Text = Date.Now.ToShortDateString
                ReasonDateAutoFilled = True
            End If

            If Not Validation.ValidationContext.DateIsValid(mtbClaimDate, False) Then
                ReasonDateAutoFilled = False
                DateInInvalid = Validation.ValidationContext.DateIsValid(mtbDateIn, False)
                ClaimDateInvalid = Validation.ValidationContext.DateIsValid(mtbClaimDate, False)
            End If

            ' Only the first two reason entries lead to court-name normalisation of CreditorName.
            If cbReason.SelectedIndex = 0 OrElse cbReason.SelectedIndex = 1 Then
                NormalizeCourtName(CreditorName)
            End If
        End If
    End Sub

    Private Sub SplitSumToRublesAndKopecks(sumInput As Double, ByRef sumRubString As String, ByRef sumKopString As String)

        ' Fix truncates toward zero, so for 1234.56 the rubles become "1234". The fractional part
        ' 0.56 is rounded to two places and multiplied to give "56".
        sumRubString = Fix(sumInput).ToString()

        sumKopString = (Math.Round(sumInput - Fix(sumInput), 2) * 100).ToString

        ' A single-digit kopeck count such as 5 (from 1234.05) is padded to "05".
        If sumKopString.Length = 1 Then
            sumKopString = "0" & sumKopString
        End If

    End Sub

    Private Function ParseSum(rub As String, kop As String) As Decimal
        rub = rub.Trim
        kop = kop.Trim
        ' One kopeck digit is read as whole kopecks: "5" becomes "05", so rub "1500" and kop "5"
        ' give 1500.05.
        If (kop.Length = 1) Then
            kop = "0" & kop
        End If
        ' Rubles must be digits only. Anything else, including spaces or a sign, makes the whole
        ' sum 0.
        Dim rx = New Regex("^\d+$")
        If rx.IsMatch(rub) Then
            ' The text is joined with a comma and converted with CDec, which follows the current
            ' culture's decimal separator.
            Return CDec(rub & "," & kop)
        End If
        Return 0
    End Function

    Private Sub UpdateButtonsEnabled()
        ' One validation result drives every button. Buttons hidden through session form settings
        ' are not touched.
        Dim validatesDate = ValidateInputs()
        btnOK.Enabled = validatesDate
        If Not Session.FormSettingFlags.HasFlag(FormSetting.HideMultiplyAddButton) Then
            btnAddCurrentCreditorClaim.Enabled = validatesDate
        End If
        If Not Session.FormSettingFlags.HasFlag(FormSetting.HidePenaltiesButton) Then
            btnPenaltiesForm.Enabled = validatesDate
        End If
        If Not Session.FormSettingFlags.HasFlag(FormSetting.HideEfrsbMsgLink) Then
            RefreshLinkStates()
        End If
    End Sub

#Region "btnPenaltiesForm"
    Private Sub OnOpenNewClaim(sender As Object, e As EventArgs) Handles btnPenaltiesForm.Click
        Dim id As Guid

        Try
            ' Same enterprise Create-right check as for the follow-up claim, but the button's
            ' DialogResult is left unchanged here.
            If Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Create) Then
                Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
                Return
            End If
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
        End Try

        ' The claim is saved first so the new form opens against stored data, then this form
        ' closes with OK once that form returns.
        id = SaveClaimRecord(False)
        RefreshEfrsbDemands(id)

        Me.Hide()

        Dim frm2 As New CreditorClaimForm(ClaimId2, FormMode, 4, GetSelectedContactId(), BuildDocumentText(), cbInclude.Checked, BuildReasonText(), mtbDateIn.Text, mtbClaimDate.Text, mtbReceiptDate.Text)

        frm2.ShowDialog(MainController.AMAState.MainForm)
        frm2.Dispose()

        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Function BuildReasonText() As String

        ' When a court name was matched, the first "АС " in the trimmed reason text is replaced
        ' with it; otherwise the reason text is used untrimmed.
        Dim validSpace = If(Not String.IsNullOrEmpty(MatchedCourtName), cbReason.Text.Trim.Replace("АС ", MatchedCourtName), cbReason.Text).ToString()

        ' " от " and the reason date are appended only when that date is valid, giving "<reason>
        ' от <date>".
        Dim validDateIncludeReason = If(Validation.ValidationContext.DateIsValid(mtbDateIncludeReason, False),
                                   " от " + mtbDateIncludeReason.Text, String.Empty).ToString()

        Return String.Concat(validSpace, validDateIncludeReason)
    End Function

    Private Function BuildDocumentText() As String

        Dim validClaimDocumentType = cmbClaimDocumentType.Text
        StringUtils.ClearControlCharInString(validClaimDocumentType)

        ' The number gets a " №" prefix only when filled, and the date an " от " prefix only when
        ' valid. Type "Договор", number "12" and an invalid date give "Договор №12".
        Dim validClaimDocumentNumber = If(Not String.IsNullOrEmpty(txtClaimDocumentNumber.Text),
                                          " №" + txtClaimDocumentNumber.Text, String.Empty).ToString()

        Dim validClaimDocumentDate = If(Validation.ValidationContext.DateIsValid(mtbClaimDocumentDate, False),
                                        " от " + mtbClaimDocumentDate.Text, String.Empty).ToString()

        Return String.Concat(validClaimDocumentType, validClaimDocumentNumber, validClaimDocumentDate)
    End Function

#End Region

#Region " DatesValidating "

    Private Sub OnReasonDateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mtbDateIncludeReason.TextChanged
        ' The reason date is copied into the inclusion date only after initialisation, only when
        ' it was auto-filled, and only while the user has not made the inclusion date differ.
        If ReasonDateAutoFilled AndAlso IsInitialized AndAlso Not DateInInvalid Then
            mtbDateIn.Text = mtbDateIncludeReason.Text
        End If

        UpdateButtonsEnabled()
    End Sub

    Private Sub OnClaimDateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mtbClaimDate.TextChanged
        ' Once the claim date differs from the reason date after initialisation, ClaimDateInvalid
        ' stays True for the rest of the form's life.
        If IsInitialized AndAlso mtbClaimDate.Text <> mtbDateIncludeReason.Text Then
            ClaimDateInvalid = True
        End If
        UpdateButtonsEnabled()
    End Sub

    Private Sub OnDateInChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mtbDateIn.TextChanged
        ' Setting DateInInvalid here stops later reason-date edits from overwriting an inclusion
        ' date the user changed by hand.
        If IsInitialized AndAlso mtbDateIn.Text <> mtbDateIncludeReason.Text Then
            DateInInvalid = True
        End If
        UpdateButtonsEnabled()
    End Sub

#End Region

#Region " Check summary value "

    ''' <summary>
    ''' The split runs when the rubles box loses focus, not on every keystroke.
    ''' </summary>
    Private Sub OnSumRubTextChanged(sender As Object, e As EventArgs) Handles txtClaimSumRub.LostFocus
        SplitSumText()
    End Sub

    ''' <summary>
    ''' Two characters are kept as they are. One character is read as tenths, so "5" becomes "50".
    ''' Any other length, including empty, gives "00".
    ''' </summary>
    Private Function FormatKopecks(sum As String) As String
        If sum.ToString.Length = 2 Then
            FormatKopecks = sum.ToString()
        ElseIf sum.ToString.Length = 1 Then
            FormatKopecks = sum.ToString() & "0"
        Else
            FormatKopecks = "00"
        End If
    End Function

#End Region

#Region " Copy sum to clipboard "

    Private Sub OnSumKeyDown(sender As Object, e As KeyEventArgs) Handles txtClaimSumRub.KeyDown
        ' Copying happens only when Ctrl+C directly follows Ctrl+A. IsCtrlAPressed is reset by
        ' every key press, so any other key in between cancels it.
        If (IsCtrlAPressed AndAlso e.KeyCode = Keys.C AndAlso e.Modifiers = Keys.Control) Then
            Dim thr As New Threading.Thread(AddressOf CopySumToClipboard)
            ' The clipboard can only be used from a single-threaded apartment thread, so the copy
            ' runs on a new STA thread.
            thr.SetApartmentState(Threading.ApartmentState.STA)
            thr.IsBackground = False
            thr.Start()
        End If
        IsCtrlAPressed = (e.KeyCode = Keys.A AndAlso e.Modifiers = Keys.Control)
    End Sub

    Private Sub CopySumToClipboard()
        ' The text is built from rubles, the culture's currency decimal separator and two kopeck
        ' digits. Padding comes first, so kopecks "5" become "05" before FormatKopecks.
        Clipboard.SetText(txtClaimSumRub.GetValue & CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalSeparator & FormatKopecks(txtClaimSumKop.Text.Trim.PadLeft(2, "0"c)))
    End Sub

    Private Sub SplitSumText()
        If (IsSumSplitEnabled) Then
            ' The pattern consumes the leading ruble digits, allowing space-separated groups, plus
            ' one optional "." or ",". Only the fractional digits are left over, so "1 234,5"
            ' leaves "5".
            Dim regex As Regex = New Regex("^(\d{1,2}\s)?(\d{1,3}\s){0,3}\d+[\.\,]?")
            Dim stringFromRub As String = regex.Replace(DirectCast(txtClaimSumRub, TextBox).Text, String.Empty)
            ' With no fractional part, as in "1500", the kopeck box is not changed.
            If (stringFromRub.Length > 0) Then
                txtClaimSumKop.Text = FormatKopecks(stringFromRub)
            End If
            Dim regexBracket As Regex = New Regex("[\.\,]\d{1,2}")
            ' The separator and up to two digits after it are then removed from the rubles text,
            ' so "1 234,5" becomes "1 234" and kopecks become "50".
            DirectCast(txtClaimSumRub, TextBox).Text = regexBracket.Replace(DirectCast(txtClaimSumRub, TextBox).Text, String.Empty)
        End If
    End Sub

#End Region

#Region "cmbClaimDocumentType drawing"

    Private Sub DrawDocumentTypeItem(sender As Object, e As System.Windows.Forms.DrawItemEventArgs) Handles cmbClaimDocumentType.DrawItem
        ' The items are drawn by hand so that a tooltip can show the full text of a selected item
        ' that is too wide.
        e.DrawBackground()

        If e.Index >= 0 Then
            Dim strDraw As String = CStr(cmbClaimDocumentType.Items(e.Index))
            Using brush As New SolidBrush(e.ForeColor)
                e.Graphics.DrawString(strDraw, cmbClaimDocumentType.Font, brush, e.Bounds)
            End Using
            If (e.State And DrawItemState.Selected) = DrawItemState.Selected Then
                Dim widthInChars As Integer = strDraw.Length
                Dim widthInPX As Integer = 0
                If widthInChars > 0 Then
                    ' Width is estimated as characters × font size in points. 40 characters at 8pt
                    ' give 320, which shows the tooltip on a 250-pixel-wide combo.
                    widthInPX = widthInChars * CInt(cmbClaimDocumentType.Font.SizeInPoints)
                End If
                If widthInPX > cmbClaimDocumentType.Width Then
                    Dim strOnHover As String = cmbClaimDocumentType.GetItemText(cmbClaimDocumentType.Items(e.Index))

                    ' The tooltip is placed 5 pixels below the item's bounds so it does not cover
                    ' the item.
                    ToolTip1.Show(strOnHover, cmbClaimDocumentType, e.Bounds.Left, e.Bounds.Bottom + 5)
                Else
                    ToolTip1.Hide(cmbClaimDocumentType)
                End If
            End If
        End If
        e.DrawFocusRectangle()
    End Sub

    ''' <summary>
    ''' Leaving the combo with the mouse hides any tooltip left over from drawing.
    ''' </summary>
    Private Sub OnDocumentTypeLeave(sender As Object, e As EventArgs) Handles cmbClaimDocumentType.MouseLeave
        ToolTip1.Hide(cmbClaimDocumentType)
    End Sub

#End Region

    Private Sub OnCoOwnerSelectionChanged(sender As Object, e As EventArgs) Handles lstCoOwners.SelectedIndexChanged
        Dim isArchive As Boolean = _creditorRegistryData.CreditorClaim(0).is_archive
        ' Deletion is allowed only with a selected co-owner and a claim that is not archived.
        btnDelCoOwner.Enabled = lstCoOwners.Items.Count > 0 AndAlso lstCoOwners.SelectedIndex > -1 AndAlso Not isArchive
    End Sub

    Private Sub OnSumKopEnter(sender As Object, e As EventArgs) Handles txtClaimSumKop.Click
        txtClaimSumKop.SelectAll()
    End Sub

    Private Sub OnOpenCourtDocumentLink(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles linkOpenReasonDoc.LinkClicked
        ' Only the first court document attached to the case book is opened.
        Dim caseCourtDs = CourtDocumentsBO.GetCourtDocumentByCaseBookId(CaseBookId)
        If caseCourtDs.CourtDocuments.Count = 0 Then
            Alert.Warning(Me, "Невозможно выполнить операцию, так как нет прикреплённого документа основания")
            Return
        End If
        Dim caseCourtRow = caseCourtDs.CourtDocuments(0)
        If caseCourtRow.Isfile_pathNull OrElse String.IsNullOrEmpty(caseCourtRow.file_path) Then
            Alert.Warning(Me, "Невозможно выполнить операцию, так как путь до документа основания отсутствует или пуст")
            Return
        End If
        ' The stored path is resolved to a full path and opened with the file's default shell
        ' handler. A missing file gives the same warning as having no document.
        Dim docPath = CourtDocumentsBO.GetCourtDocFullPath(caseCourtRow)
        If IO.File.Exists(docPath) Then
            Process.Start(docPath)
        Else
            Alert.Warning(Me, "Невозможно выполнить операцию, так как нет прикреплённого документа основания")
        End If
    End Sub

    Private Sub OnDateInValidating(sender As Object, e As EventArgs) Handles mtbDateIn.GotFocus
        ' When the inclusion date field gains focus while it is invalid and inclusion is checked,
        ' it takes the reason date.
        If Not Validation.ValidationContext.DateIsValid(mtbDateIn, False) AndAlso cbInclude.Checked Then
            mtbDateIn.Text = mtbDateIncludeReason.Text
        End If
    End Sub

    Private Sub OnGenerateEgrulExtract(sender As Object, e As EventArgs) Handles btnExtractFromEGRUL.Click
        ' The licence is re-initialised so the support end date checked next is current. Expired
        ' support opens the activation form instead of the extract.
        WorkspaceState.InitializeLicense()

        If WorkspaceState.MaxSupportDate < Date.Now Then
            Dim formSupport = New SupportActivationForm With {
                .StartPosition = FormStartPosition.CenterParent
            }
            formSupport.ShowDialog(Me)
            Return
        End If

        'Если (IdContact) уже получен, то дальше не выполняем запросов для его поиска
        If ContactId = Guid.Empty Then
            ' The contact is looked up through the claim's registry record only when no contact id
            ' is known yet.
            Dim registryDs As New CreditorRegistryDS()
            Dim creditorId As Guid = _creditorRegistryData.CreditorClaim(0).registry_id
            CreditorRegistryBO.GetById(creditorId, registryDs, Nothing)
            If registryDs.CreditorRegistry.Count > 0 Then
                ContactId = registryDs.CreditorRegistry(0).contact_id
            End If
        End If

        Dim contact As ContactDS.ContactRow = ContactBO.GetById(ContactId, Nothing).Contact(0)
        ' Person contacts are refused with the message that extracts are for companies only.
        If contact.type_id = DBCommon.GetGuid(DBCommon.ContactType.Person) Then
            Alert.Info(Me, "Выписка из ЕГРЮЛ доступна только для предприятий")
            Return
        End If

        Dim ogrn As String = String.Empty
        Dim inn As String = String.Empty
        Dim shortName As String = String.Empty

        If Not contact.IsogrnNull Then
            ogrn = contact.ogrn
        End If
        If Not contact.IsinnNull Then
            inn = contact.inn
        End If
        If Not contact.IsshortnameNull Then
            shortName = contact.shortname
        End If

        If String.IsNullOrEmpty(shortName) Then
            shortName = contact.ContactFullName
        End If

        ' At least one of INN or OGRN is needed. Having INN alone still runs the extract, after a
        ' warning that the result may be inaccurate.
        If String.IsNullOrEmpty(ogrn) AndAlso String.IsNullOrEmpty(inn) Then
            Alert.Info(Me, "Для получения выписки из ЕГРЮЛ нужно заполнить ИНН или ОГРН")
        Else
            If String.IsNullOrEmpty(ogrn) Then
                Alert.Info(Me, "Т.к. ОГРН не заполнено, Вы можете получить неточную информацию о предприятии")
            End If
            ' The extract is generated into the current procedure's folder and labelled with the
            ' short name, or with the full name when the short name is empty.
            Dim pathProcedureFolder As String =
                    FileStorageBO.GetProcedureFolderPath(WorkspaceState.CurrentManagerId, MainController.AMAState.DebtorID,
                                                         MainController.AMAState.ProcedureID, Nothing)
            If Not ExtractFromEGRUL.GenerateExtract(inn, ogrn, pathProcedureFolder, shortName) Then
                Alert.Info(Me, "Для контрагента с указанными данными не найдено информации на ЕГРЮЛ. " & vbCrLf &
                            "Проверьте правильность заполнения полей ОГРН и ИНН.")
            End If
        End If
        ' The statistic is sent even when the identifiers were missing or nothing was found. It is
        ' not sent for expired support or for person contacts, since those paths return earlier.
        DirectCast(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.BtnCompanyInformation, Nothing)
    End Sub

#Region "IExternalCreditor"
    Public Function GetMimelioEgripOptions() As String Implements IExternalCreditor.GetMimelioEgripOptions
        ' These interface members only pass on settings JSON from ContactMapper to the external
        ' creditor component, one settings set per lookup kind.
        Return ContactMapper.GetSuggestSettingsJson()
    End Function

    Public Function GetMimelioCounterpartyOptions() As String Implements IExternalCreditor.GetMimelioCounterpartyOptions
        Return ContactMapper.GetSearchSettingsJson()
    End Function

    Public Function GetRbnkBankOptions() As String Implements IExternalCreditor.GetRbnkBankOptions
        Return ContactMapper.GetBankSearchSettingsJson()
    End Function

    Public Function GetRbnkBranchOptions() As String Implements IExternalCreditor.GetRbnkBranchOptions
        Return ContactMapper.GetFilialSearchSettingsJson()
    End Function
#End Region

#Region "chbClaimIsNotVote"
    Private Sub OnNotVoteChecked(sender As Object, e As EventArgs) Handles chbClaimIsNotVote.CheckedChanged
        ' The confirmation appears only when ShowVoteWarning is set. Cancelling unchecks the box,
        ' which raises CheckedChanged again but with Checked False, so the prompt does not repeat.
        If chbClaimIsNotVote.Checked AndAlso ShowVoteWarning Then
            If (Not Alert.OkCancel(Me, "Размер данного требования не будет учтен при подсчете голосов в собрании кредиторов на основании п. 23 Постановления Пленума Верховного Суда РФ от 13.10.2015 № 45")) Then
                chbClaimIsNotVote.Checked = False
            End If
        End If
    End Sub

    Private Sub OnNotVoteTooltipShow(sender As Object, e As EventArgs) Handles chbClaimIsNotVote.MouseHover
        ' Hovering shows a multi-line tooltip with the legal grounds for the not-voting mark,
        ' broken up by vbCrLf.
        ToolTipForChbClaimIsNotVote.Show("Участие в первом собрании кредиторов в " & vbCrLf & "процедуре РД возможно при" & vbCrLf & " своевременном предъявлении требования." & vbCrLf & "Основание п. 2 ст. 213.8 Закона о " & vbCrLf & "банкротстве и п. 23 Постановления " & vbCrLf & "Пленума Верховного Суда РФ от " & vbCrLf & "13.10.2015 № 45", chbClaimIsNotVote)
    End Sub
#End Region
End Class
End Namespace
