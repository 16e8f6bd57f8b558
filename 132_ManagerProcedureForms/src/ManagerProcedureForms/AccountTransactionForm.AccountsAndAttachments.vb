#Region " Imports "

Imports OBVEVO
Imports OBVEVO.Data
Imports OBVEVO.Data.DBCommon
Imports GARTARO.Data.CS
Imports GARTARO.Data.CS.LivingWage.Forms
Imports GARTARO.Documents
Imports GARTARO.Domain

Imports log4net

#End Region

Namespace ManagerProcedureForms
Partial Public Class AccountTransactionForm
    Inherits Form

#Region " Data "

    ''' <summary>
    ''' Bitmap created by this form for the attachment preview; it is Nothing while the generic icon
    ''' is shown, so only images this form made are ever disposed when the preview is replaced.
    ''' </summary>
    Private _attachedPreviewImage As Image

#End Region

    ''' <summary>
    ''' Rebinds the combo to a fresh list from GetAccountItems, clearing DataSource first so the old
    ''' binding is dropped before the new list is attached. The list is also kept in the field
    ''' matching the combo, so later lookups by index see the same entries as the control.
    ''' </summary>
    Private Sub FillAccountComboBox(ByVal cmb As ComboBox, Optional ByVal accountType As AccountTypeEnum = Nothing, Optional ByVal forDebtor As Boolean = True)
        cmb.DataSource = Nothing

        Dim items = GetAccountItems(accountType, forDebtor)
        cmb.DataSource = items

        ' The list always has a placeholder at each end, so a count above 2 means at least one
        ' real account exists. Example: three matching rows give five items, and index 1 is the
        ' first real account.
        If (accountType <> Nothing) AndAlso (items.Count > 2) Then
            cmb.SelectedIndex = 1
        End If

        If (cmb Is Me.cmbDebtorAccountTarget) Then
            _debtorAccountItems = items
        Else
            _accountItems = items
        End If
    End Sub

    ''' <summary>
    ''' Обновление отображения в отчетах для фиксированых счетов
    ''' </summary>
    Private Sub UpdateReportShownState()
        ' Only income transactions show the report checkbox, and only when the account selected in
        ' cmbAccountTarget is found among all accounts and its inreport flag is set. For a stored
        ' transaction the box shows the inverse of show_in_report; a new one with an empty
        ' account_id starts unchecked. If no account matches, the checkbox keeps its current
        ' state.
        If _accountingType = AccountingTypeEnum.Income Then
            Dim idForFind = CType(cmbAccountTarget.SelectedItem, OBVEVO.DataUtils.NameIdComboItem).ID
            Dim account = Me.GetAllAccounts?.FirstOrDefault(Function(ac) ac.account_id = idForFind)
            If account IsNot Nothing Then
                cbReportShown.Visible = account.inreport

                If TransactionRow IsNot Nothing AndAlso TransactionRow.account_id <> Guid.Empty Then
                    cbReportShown.Checked = Not TransactionRow.show_in_report
                Else
                    cbReportShown.Checked = False
                End If
            End If
        Else
            cbReportShown.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Builds the combo list as a leading placeholder entry, the matching account rows, then a
    ''' trailing placeholder. Passing Nothing for the enum means its zero value and selects open
    ''' accounts only (no close date). A specific type selects every account of that type, closed or
    ''' not.
    ''' </summary>
    Private Function GetAccountItems(ByVal AccountTypeParam As OBVEVO.Data.DBCommon.AccountTypeEnum, ByVal forDebtor As Boolean) As List(Of AccountEntry)

        Dim result As New List(Of AccountEntry) From {New AccountEntry(Nothing, True)}
        Dim res As EnumerableRowCollection

        If forDebtor Then

            ' Debtor lists are ordered by the deptor column; the non-debtor branch keeps dataset
            ' order.
            If AccountTypeParam = Nothing Then
                res =
                    From dar As DeptorAccountDS.DeptorAccountRow In _debtorAccountDataSet.DeptorAccount _
                    Where dar.Isclose_dateNull _
                    Order By dar.deptor
            Else
                res =
                    From dar As DeptorAccountDS.DeptorAccountRow In _debtorAccountDataSet.DeptorAccount _
                    Where dar.account_type = AccountTypeParam _
                    Order By dar.deptor
            End If

        Else

            If AccountTypeParam = Nothing Then
                res =
                    From dar As DeptorAccountDS.DeptorAccountRow In _debtorAccountDataSet.DeptorAccount _
                    Where dar.Isclose_dateNull
            Else
                res =
                    From dar As DeptorAccountDS.DeptorAccountRow In _debtorAccountDataSet.DeptorAccount _
                    Where dar.account_type = AccountTypeParam
            End If

        End If

        For Each dar As DeptorAccountDS.DeptorAccountRow In res
            result.Add(New AccountEntry(dar, False))
        Next

        ' Trailing placeholder entry; FillAccountComboBox relies on both placeholders when it
        ' checks items.Count > 2.
        result.Add(New AccountEntry(Nothing, False))

        Return result
    End Function

#Region " Autobasing "

    ''' <summary>
    ''' Any edit to the notes, subcategory, document number or type, debit list or transaction date
    ''' recomputes the basing text.
    ''' </summary>
    Private Sub OnTransactionFieldChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbNotes.TextChanged,
        tbSubcategory.TextChanged, tbDocNum.TextChanged, tbDocType.TextChanged, listDebit.TextChanged,
        mtbTransactionDate.TextChanged
        UpdateAutoBasingInfo()
    End Sub

    ''' <summary>
    ''' Besides refreshing the basing text, a change of account type resynchronises every claim row
    ''' property.
    ''' </summary>
    Private Sub OnAccountTypeChanged(sender As Object, e As EventArgs)
        UpdateAutoBasingInfo()
        SyncClaimRows(PropertyKind.All)
    End Sub

    Private Sub UpdateAutoBasingInfo()
        ' An incomplete or invalid transaction date is passed as an empty string, so partial
        ' typing in the masked box never reaches the basing text.
        Dim strPaymentDate = If(OBVEVO.Common.Validation.ValidationContext.DateIsValid(mtbTransactionDate, False), mtbTransactionDate.Text, String.Empty)

        ' The debit list's text takes precedence. The category text is used only when the debit
        ' list is empty.
        If CType(listDebit, UserControl).Text.Equals(String.Empty) Then
            _autoBasingInfo = OBVEVO.Data.BO.AccountTransactionBO.GetAutoBasingInfo(tbDocNum.Text, tbDocType.Text, cmbCategory.Text, tbNotes.Text, strPaymentDate, False)
        Else
            _autoBasingInfo = OBVEVO.Data.BO.AccountTransactionBO.GetAutoBasingInfo(tbDocNum.Text, tbDocType.Text, CType(listDebit, UserControl).Text, tbNotes.Text, strPaymentDate, False)
        End If

        ' _autoBasingInfo is always refreshed, but the payment basing box is overwritten only
        ' while auto basing is checked. Manual text therefore survives until the box is ticked
        ' again.
        If cbAutoBasing.Checked Then
            tbPaymentBasing.Text = _autoBasingInfo
        End If
    End Sub

#End Region

#Region " Add Category "

    ''' <summary>
    ''' Lets the user add a category through a dialog whose title depends on the accounting type,
    ''' then selects it in cmbCategory.
    ''' </summary>
    Private Sub AddNewAccountingCategory()
        Using frmAddCategory As New CategoryInputForm()

            Select Case _accountingType
                Case AccountingTypeEnum.Outcome
                    frmAddCategory.Text = "Новый вид расхода"
                Case AccountingTypeEnum.Income
                    frmAddCategory.Text = "Новый источник поступления"
                Case AccountingTypeEnum.Transfer
                    frmAddCategory.Text = "Новый вид перевода"
            End Select

            If frmAddCategory.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then

                ' The category combo is bound to strings, so its data source is copied into a list
                ' for the duplicate check and for re-sorting.
                Dim categories As List(Of String) = (From item In cmbCategory.DataSource Select CType(item, String)).ToList()

                ' The duplicate check is an exact, case-sensitive match. A name already present is
                ' just selected and is not created again.
                If categories.IndexOf(frmAddCategory.Category) = -1 Then

                    Dim cat As String = String.Empty

                    ' Income categories are stored with code "I"; outcome and transfer share code
                    ' "E".
                    Select Case Me._accountingType
                        Case AccountingTypeEnum.Income : cat = "I"
                        Case AccountingTypeEnum.Outcome,
                             AccountingTypeEnum.Transfer : cat = "E"
                    End Select

                    Try
                        OBVEVO.Data.BO.AccountCategoryBO.Create(frmAddCategory.Category, cat)
                        categories.Add(frmAddCategory.Category)

                        ' The list is rebound sorted so the new category appears in alphabetical
                        ' order.
                        cmbCategory.DataSource = (From s As String In categories Order By s)
                        cmbCategory.SetTextAndResetFilter(frmAddCategory.Category)
                    Catch ex As OBVEVO.Data.BOException
                        ' If creation fails, the method logs, warns and leaves without selecting
                        ' anything, so the combo keeps its previous text.
                        _log.Error("Произошла ошибка при создании нового вида денежной операции", ex)
                        OBVEVO.Common.Alert.Warning(Me, "Произошла ошибка при создании нового вида денежной операции")
                        Exit Sub
                    End Try

                End If

                ' Selects the entered category whether it already existed or was just created.
                cmbCategory.SetTextAndResetFilter(frmAddCategory.Category)
            End If

        End Using
    End Sub

#End Region

    ''' <summary>
    ''' Appends a description of the current field values to _accountTargetText and always sets
    ''' _hasChanges. The text is never cleared here, so each call adds onto what is already there.
    ''' Example: account "Касса", amount 100 and category "Аренда" append "Касса, сумма: 100,
    ''' категория: Аренда".
    ''' </summary>
    Public Sub BuildChangeDescription()
        _hasChanges = True

        ' With no text in the account combo, the main account label is used.
        If String.IsNullOrEmpty(cmbAccountTarget.Text) Then
            _accountTargetText &= " Основной"
        Else
            _accountTargetText &= cmbAccountTarget.Text
        End If

        If Not String.IsNullOrEmpty(tbAmount.Text) Then
            _accountTargetText &= ", сумма: " & tbAmount.Text
        End If

        If Not String.IsNullOrEmpty(tbDocNum.Text) Then
            _accountTargetText &= ", номер документа: " & tbDocNum.Text
        End If

        If Not String.IsNullOrEmpty(tbDocType.Text) Then
            _accountTargetText &= ", тип документа: " & tbDocType.Text
        End If

        If Not String.IsNullOrEmpty(cmbCategory.Text) Then
            _accountTargetText &= ", категория: " & cmbCategory.Text
        End If

        ' The payment date is included only when the masked box holds a valid date; blank or
        ' partial input is skipped.
        If OBVEVO.Common.Validation.ValidationContext.DateIsValid(mtbPaymentDate, False) Then
            _accountTargetText &= ", дата оплаты: " & mtbPaymentDate.Text
        End If

        If Not String.IsNullOrEmpty(tbPayer.Text) Then
            ' The same payer box means the recipient for outcome and the payer for income or
            ' transfer, so its label follows the accounting type.
            If _accountingType = AccountingTypeEnum.Outcome Then
                _accountTargetText &= ", получатель: " & tbPayer.Text
            Else
                _accountTargetText &= ", плательщик: " & tbPayer.Text
            End If
        End If

        If Not String.IsNullOrEmpty(tbNotes.Text) Then
            _accountTargetText &= ", " & tbNotes.Text
        End If
    End Sub

    ''' <summary>
    ''' Compares a stored transaction with the form and returns a comma-joined list of differences,
    ''' setting _hasChanges for each one. The account clause always comes first: it either names the
    ''' unchanged account or reports the change.
    ''' </summary>
    Public Function BuildChangeSummary(ByVal transaction As AccountDS.AccountTransactionRow) As String
        Dim result As String = String.Empty

        Select Case _accountingType
            Case AccountingTypeEnum.Income
                If transaction.account_id.Equals(CType(cmbAccountTarget.SelectedItem, OBVEVO.DataUtils.NameIdComboItem).ID) Then
                    result = result & "Доход со счета " & cmbAccountTarget.Text
                Else
                    result = result & "Изменили счет на " & cmbAccountTarget.Text
                    _hasChanges = True
                End If
            Case AccountingTypeEnum.Outcome
                If transaction.account_id.Equals(CType(cmbAccountTarget.SelectedItem, OBVEVO.DataUtils.NameIdComboItem).ID) Then
                    result = result & "Расход со счета " & cmbAccountTarget.Text
                Else
                    result = result & "Изменили счет на " & cmbAccountTarget.Text
                    _hasChanges = True
                End If
            Case AccountingTypeEnum.Transfer
                ' Transfer uses the same unchanged-account wording as income.
                If transaction.account_id.Equals(CType(cmbAccountTarget.SelectedItem, OBVEVO.DataUtils.NameIdComboItem).ID) Then
                    result = result & "Доход со счета " & cmbAccountTarget.Text
                Else
                    result = result & "Изменили счет на " & cmbAccountTarget.Text
                    _hasChanges = True
                End If
        End Select

        ' The stored amount is compared by absolute value. Example: a stored -500 and a typed
        ' "500" are equal, so no amount clause is added.
        If Convert.ToDouble(Math.Abs(transaction.amount)) <> CDbl(tbAmount.Text) Then
            result = result & ", изменили сумму " & CStr(transaction.amount) & " на " & tbAmount.Text
            _hasChanges = True
        End If

        ' Document date, number and type, payment date, payer and payment basing are compared only
        ' when the stored value is not null. Category, subcategory and notes are compared
        ' unconditionally.
        If Not transaction.IsdocdateNull() Then
            If Not transaction.docdate.Equals(CDate(mtbTransactionDate.Text)) Then
                result = result & ", изменили дату документа " & transaction.docdate.ToShortDateString() & " на " & mtbTransactionDate.Text
                _hasChanges = True
            End If
        End If

        If Not transaction.IsdocnumNull() AndAlso Not transaction.docnum.Equals(tbDocNum.Text) Then
            result = result & ", изменили номер документа " & transaction.docnum & " на " & tbDocNum.Text
            _hasChanges = True
        End If

        If Not transaction.IsdoctypeNull() AndAlso Not transaction.doctype.Equals(tbDocType.Text) Then
            result = result & ", изменили тип документа " & transaction.doctype & " на " & tbDocType.Text
            _hasChanges = True
        End If

        If Not transaction.category.Equals(cmbCategory.Text) Then
            result = result & ", изменили категорию " & transaction.category & " на " & cmbCategory.Text
            _hasChanges = True
        End If

        If Not transaction.subcategory.Equals(tbSubcategory.Text) Then
            result = result & ", изменили подкатегорию " & transaction.subcategory & " на " & tbSubcategory.Text
            _hasChanges = True
        End If

        If Not transaction.Ispayment_dateNull() Then
            If Not transaction.payment_date.Equals(CDate(mtbPaymentDate.Text)) Then
                result = result & ", изменили дату платежа " & transaction.payment_date.ToShortDateString() & " на " & mtbPaymentDate.Text
                _hasChanges = True
            End If
        End If

        If Not transaction.IspayerNull() AndAlso Not transaction.payer.Equals(tbPayer.Text) Then
            If _accountingType = AccountingTypeEnum.Outcome Then
                result = result & ", изменили получателя " & transaction.payer & " на " & tbPayer.Text
            Else
                result = result & ", изменили плательщика " & transaction.payer & " на " & tbPayer.Text
            End If
            _hasChanges = True
        End If

        If Not transaction.Ispayment_basingNull() AndAlso Not transaction.payment_basing.Equals(tbPaymentBasing.Text) Then
            result = result & ", изменили источник поступления " & transaction.payment_basing & " на " & tbPaymentBasing.Text
            _hasChanges = True
        End If

        If Not transaction.notes.Equals(tbNotes.Text) Then
            result = result & ", изменили примечание " & transaction.notes & " на " & tbNotes.Text
            _hasChanges = True
        End If

        Return result
    End Function

    ''' <summary>
    ''' "Save and add another": saves this transaction through the OK button, closes this form and
    ''' opens a fresh form for the same procedure and contact. It may then open the claim editor.
    ''' </summary>
    Private Sub OnSaveClicked2(sender As Object, e As EventArgs) Handles btnMoreAccountTransaction.Click

        ' Validation failure stops everything before any access check or save.
        If ValidateForm() = False Then
            Exit Sub
        End If

        ' The access check applies only when the g_IsProPlus flag is set. Any exception during the
        ' check is logged and aborts the save.
        Try
            'Проверка уровня доступа

            If (OBVEVO.Common.Common.g_IsProPlus AndAlso
            (Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Create))) Then

                OBVEVO.Common.Alert.Warning(Me, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel)
                Exit Sub
            End If

        Catch ex As Exception
            _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
            Exit Sub
        End Try

        ' The chain is allowed for income, when the checkbox is ticked, or when the claims queue
        ' is set to "не добавлять". Otherwise the user only gets an explanation.
        If ((_accountingType = AccountingTypeEnum.Income) OrElse
            (cbOpenFormDialogCreateClaimCur.Checked) OrElse
                   (cmbCurClaimsQueue.SelectedItem.Equals("не добавлять"))
        ) Then
            ' The OK button's own handler does the saving. The form is then hidden and closed, and
            ' both creditor registry datasets are replaced with empty ones before the follow-up
            ' form is built.
            btnOk.PerformClick()
            Me.Hide()
            Me.Close()
            _creditorRegistry = New CreditorRegistryDS()
            _creditorRegistryCopy = New CreditorRegistryDS()

            Dim showClaimDialog As Boolean = False

            ' A form with no prefilled basing and no claim flags gets the constructor with the
            ' accounting model. Otherwise the follow-up form inherits the current claim flags.
            If (Not _isBasingPrefilled) AndAlso
                (Not _isClaimCancelMode) AndAlso
                (Not _isClaimRequired) AndAlso
                (Not _isClaimHidden) Then

                Me.DialogResult = System.Windows.Forms.DialogResult.Retry

                Dim frm As New AccountTransactionForm(
                    _manProcId,
                    TransactionId,
                    AccountingModelBase.AccountingAccount,
                    _accountingType,
                    True, False, True, False,
                    GetCreditorRegistryDS,
                    _contactId,
                    True,
                    Nothing,
                    Nothing,
                    Guid.Empty,
                    False)

                frm.ShowDialog(CType(OBVEVO.UIBase.AMABaseController.Instance, MainController).AMAState.MainForm)
                ' The follow-up form's checkbox decides whether the claim editor should open once
                ' it closes.
                showClaimDialog = Not frm.cbOpenFormDialogCreateClaimCur.Checked
                frm.Dispose()
            Else
                Me.DialogResult = System.Windows.Forms.DialogResult.Retry

                Dim frm As New AccountTransactionForm(
                    _manProcId,
                    TransactionId,
                    _accountingType,
                    _isBasingPrefilled,
                    True,
                    _isClaimRequired,
                    _isClaimCancelMode,
                    _isClaimHidden,
                    GetCreditorRegistryDS,
                    _contactId,
                    True,
                    False,
                    Guid.Empty)

                frm.ShowDialog(CType(OBVEVO.UIBase.AMABaseController.Instance, MainController).AMAState.MainForm)
                showClaimDialog = Not frm.cbOpenFormDialogCreateClaimCur.Checked
                frm.Dispose()
            End If

            ' The claim editor opens for the first creditor claim only if the follow-up form left
            ' its checkbox clear, at least one claim exists, and the current user's
            ' open_create_form_claim_cur setting is off.
            If showClaimDialog AndAlso
                (Me.GetCreditorRegistryDS.CreditorClaim.Count > 0) AndAlso
                    (Not OBVEVO.Data.BO.UserBO.GetById(WorkspaceState.CurrentUser.Id).User(0).open_create_form_claim_cur) Then

                Dim frm As New ClaimEditForm(Me.GetCreditorRegistryDS.CreditorClaim(0), _manProcId, False)

                frm.ShowDialog()
                frm.Dispose()
            End If
            ' The Retry result set earlier is overwritten, so the caller finally sees OK.
            Me.DialogResult = Windows.Forms.DialogResult.OK
        Else
            OBVEVO.Common.Alert.Info(Me, "Добавление еще одного расхода возможно при наличии галочки без открытия окна создания текущего требования")
        End If
    End Sub

    ''' <summary>
    ''' Owner-draws claims queue entries. Entries longer than 150 characters get a rectangle twice
    ''' the item height so the text can wrap onto a second line.
    ''' </summary>
    Private Sub DrawClaimsQueueItem(sender As Object, e As DrawItemEventArgs) Handles cmbCurClaimsQueue.DrawItem

        ' A negative index means no item is being drawn, and nothing is painted.
        If 0 <= e.Index Then

            Dim itemText As String = cmbCurClaimsQueue.Items.Item(e.Index).ToString()

            ' The focused entry gets the inactive caption background; the others get the window
            ' background.
            If (e.State And DrawItemState.Focus) = DrawItemState.Focus Then
                e.Graphics.FillRectangle(SystemBrushes.InactiveCaption, e.Bounds)
            Else
                e.Graphics.FillRectangle(SystemBrushes.Window, e.Bounds)
            End If

            Dim l As Int32 = itemText.Length

            Using itemFont As New Font(Me.cmbCurClaimsQueue.Font, FontStyle.Regular)
                If l <= 150 Then
                    e.Graphics.DrawString(itemText, itemFont, Brushes.Black, New Rectangle(e.Bounds.Left, e.Bounds.Top, e.Bounds.Width, cmbCurClaimsQueue.ItemHeight))
                Else
                    e.Graphics.DrawString(itemText, itemFont, Brushes.Black, New Rectangle(e.Bounds.Left, e.Bounds.Top, e.Bounds.Width, cmbCurClaimsQueue.ItemHeight * 2))
                End If
            End Using
        End If

    End Sub

#Region " Calculation Amount "

    ''' <summary>
    ''' The first click after the amount box gains focus selects all its text so a new value can be
    ''' typed over it. Later clicks place the caret normally until LostFocus resets the flag.
    ''' </summary>
    Private Sub OnAmountEnter(sender As Object, e As EventArgs) Handles tbAmount.Click
        If Not Me._amountSelectPending Then
            tbAmount.SelectAll()
        End If
        _amountSelectPending = True
    End Sub

    Private Sub OnAmountLeave(sender As Object, e As EventArgs) Handles tbAmount.LostFocus
        Me._amountSelectPending = False
    End Sub

    ''' <summary>
    ''' Opens the living-wage calculator for the debtor of the current procedure. On OK it writes
    ''' the result into the amount box in "n" format, with group separators and two decimals in the
    ''' current culture.
    ''' </summary>
    Private Sub OnLivingWageLinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles linkCalCulationOfAmount.LinkClicked
        Dim row = OBVEVO.Data.BO.DeptorBO.GetById(GetManProcRow.deptor_id)
        Dim deptorRow = OBVEVO.Data.BO.DeptorBO.GetById(GetManProcRow.deptor_id).Deptor(0)

        Dim livingWageForm As New FormCalculationLivingWageMinimum(
            _manProcId,
            row,
            _amountCalculator)

        livingWageForm.ShowDialog()

        If livingWageForm.DialogResult = System.Windows.Forms.DialogResult.OK Then
            Me.tbAmount.Text = livingWageForm.sumLivingWage.ToString("n")
        End If

        ' The analytics event is sent every time the link is clicked, whether or not the
        ' calculation was accepted.
        OBVEVO.Analytics.GoogleAnalytics.Instance.SendAction("Прожиточный минимум", "Расчет суммы прожиточного минимума", "Расчет суммы прожиточного минимума")
    End Sub

#Region " Mouse handlers "

    ''' <summary>
    ''' The hover handlers below swap each action label's icon for its "2" variant with dark gray
    ''' text on enter, and restore the normal icon and black text on leave.
    ''' </summary>
    Private Sub OnAddElementMouseEnter(sender As Object, e As EventArgs) Handles lblAdd.MouseEnter
        With CType(sender, Label)
            .Image = OBVEVO.UIBase.IconList.GetImage("TAddElement2.png")
            .ForeColor = Color.DarkGray
        End With
    End Sub

    Private Sub OnAddElementMouseLeave(sender As Object, e As EventArgs) Handles lblAdd.MouseLeave
        With CType(sender, Label)
            .Image = OBVEVO.UIBase.IconList.GetImage("TAddElement.png")
            .ForeColor = Color.Black
        End With
    End Sub

    Private Sub OnPrintMouseEnter(sender As Object, e As EventArgs) Handles lblPrintFile.MouseEnter
        With CType(sender, Label)
            .Image = OBVEVO.UIBase.IconList.GetImage("TPrint2.png")
            .ForeColor = Color.DarkGray
        End With
    End Sub

    Private Sub OnPrintMouseLeave(sender As Object, e As EventArgs) Handles lblPrintFile.MouseLeave
        With CType(sender, Label)
            .Image = OBVEVO.UIBase.IconList.GetImage("TPrint.png")
            .ForeColor = Color.Black
        End With
    End Sub

    Private Sub OnOpenFolderMouseEnter(sender As Object, e As EventArgs) Handles lblOpenAttachFolder.MouseEnter
        With CType(sender, Label)
            .Image = OBVEVO.UIBase.IconList.GetImage("TOpenFolder2.png")
            .ForeColor = Color.DarkGray
        End With
    End Sub

    Private Sub OnOpenFolderMouseLeave(sender As Object, e As EventArgs) Handles lblOpenAttachFolder.MouseLeave
        With CType(sender, Label)
            .Image = OBVEVO.UIBase.IconList.GetImage("TOpenFolder.png")
            .ForeColor = Color.Black
        End With
    End Sub

    Private Sub OnDeleteMouseEnter(sender As Object, e As EventArgs) Handles lblDelete.MouseEnter
        With CType(sender, Label)
            .Image = OBVEVO.UIBase.IconList.GetImage("TDelete2.png")
            .ForeColor = Color.DarkGray
        End With
    End Sub

    Private Sub OnDeleteMouseLeave(sender As Object, e As EventArgs) Handles lblDelete.MouseLeave
        With CType(sender, Label)
            .Image = OBVEVO.UIBase.IconList.GetImage("TDelete.png")
            .ForeColor = Color.Black
        End With
    End Sub

#End Region

#End Region

#Region " Attachment file "

    ''' <summary>
    ''' Checks Create access, lets the attached-file store pick files, then rebinds the list and
    ''' selects the first added file.
    ''' </summary>
    Private Sub OnAddAttachmentClicked(sender As Object, e As EventArgs) Handles lblAdd.Click
        'Проверка уровня доступа
        Dim addedFiles As List(Of String)

        Try

            If (OBVEVO.Common.Common.g_IsProPlus AndAlso
             (Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Create))) Then

                OBVEVO.Common.Alert.Warning(Me, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel)
                Exit Sub
            End If

        Catch ex As Exception
            _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
            Exit Sub
        End Try

        ' An empty list means nothing was added, and the list and selection are left untouched.
        addedFiles = _attachedFile.AddAttachedFile()

        If addedFiles.Count > 0 Then
            BindAttachedFiles()
            ' AddAttachedFile returns the picked file names; the entry with the first name is selected.
            lbAttachedFiles.SelectedItem = _attachedFile.FileList.Find(Function(x) x.Name = addedFiles(0))
        End If
    End Sub

    ''' <summary>
    ''' Printing requires the same Create access as adding. It acts only when an attachment is
    ''' selected.
    ''' </summary>
    Private Sub OnPrintAttachmentClicked(sender As Object, e As EventArgs) Handles lblPrintFile.Click
        'Проверка уровня доступа
        Try
            If (OBVEVO.Common.Common.g_IsProPlus AndAlso
            (Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Create))) Then

                OBVEVO.Common.Alert.Warning(Me, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel)
                Exit Sub
            End If

        Catch ex As Exception
            _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
            Exit Sub
        End Try

        If Not lbAttachedFiles.SelectedItem Is Nothing Then
            CType(lbAttachedFiles.SelectedItem, GARTARO.Data.CS.AttachedFile.AttachedFileInfo).TryPrintFile()
        End If
    End Sub

    ''' <summary>
    ''' Does nothing until the transaction has an id, because an unsaved transaction has Guid.Empty.
    ''' </summary>
    Private Sub OnOpenFolderClicked(sender As Object, e As EventArgs) Handles lblOpenAttachFolder.Click
        If TransactionId = Guid.Empty Then
            Exit Sub
        End If

        _attachedFile.OpenAttachedFileFolder()
    End Sub

    ''' <summary>
    ''' Requires Delete access and a confirmation before the selected file is removed from the store
    ''' and the list rebound.
    ''' </summary>
    Private Sub OnDeleteAttachmentClicked(sender As Object, e As EventArgs) Handles lblDelete.Click
        'Проверка уровня доступа
        Try

            If (OBVEVO.Common.Common.g_IsProPlus AndAlso
             (Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Delete))) Then

                OBVEVO.Common.Alert.Warning(Me, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel)
                Exit Sub
            End If

        Catch ex As Exception
            _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
            Exit Sub
        End Try

        If Not lbAttachedFiles.SelectedItem Is Nothing _
            AndAlso OBVEVO.Common.Alert.YesNo(Me, String.Format("Удалить файл {0} из файлового хранилища?",
            CType(lbAttachedFiles.SelectedItem, GARTARO.Data.CS.AttachedFile.AttachedFileInfo).Name)) Then
            _attachedFile.RemoveAttachedFile(CType(lbAttachedFiles.SelectedItem, GARTARO.Data.CS.AttachedFile.AttachedFileInfo))
            BindAttachedFiles()
        End If
    End Sub

    ''' <summary>
    ''' Adds every file in the top level of the folder to the list, without subfolders. The folder
    ''' must exist, or DirectoryInfo.GetFiles throws.
    ''' </summary>
    Private Sub LoadAttachedFiles(ByVal folderPath As String)
        Dim di As New IO.DirectoryInfo(folderPath)
        Dim aryFi As IO.FileInfo() = di.GetFiles()

        For Each fi As IO.FileInfo In aryFi
            lbAttachedFiles.Items.Add(New OBVEVO.Data.BO.Mail.ItemListFile(fi.FullName))
        Next
    End Sub

    ''' <summary>
    ''' Shows a preview of the selected attachment; clearing the selection leaves the current
    ''' preview in place.
    ''' </summary>
    Private Sub OnAttachmentSelectionChanged(sender As Object, e As EventArgs) Handles lbAttachedFiles.SelectedIndexChanged
        If lbAttachedFiles.SelectedItem IsNot Nothing Then
            Dim selFile = CType(lbAttachedFiles.SelectedItem, GARTARO.Data.CS.AttachedFile.AttachedFileInfo)

            Dim oldPreview As Image = _attachedPreviewImage

            If selFile.IsImage Then
                Dim previewImage As Image
                ' The image is copied into a new Bitmap so the stream and source image can be
                ' closed at once. Otherwise the file would stay locked for as long as the preview
                ' lives.
                Using fs As New IO.FileStream(selFile.Info.FullName, IO.FileMode.Open)
                    Using img As Image = Drawing.Image.FromStream(fs)
                        previewImage = New Drawing.Bitmap(img)
                    End Using
                End Using
                pbAttachedFile.Image = previewImage
                _attachedPreviewImage = previewImage
            Else
                ' Non-image files show the generic icon. The field is cleared so this shared icon
                ' is never disposed by this form.
                pbAttachedFile.Image = OBVEVO.UIBase.IconList.GetImage("preview.png")
                _attachedPreviewImage = Nothing
            End If

            ' The previous bitmap is disposed only after the picture box points at the new image,
            ' so the box never holds a disposed image.
            If oldPreview IsNot Nothing Then
                oldPreview.Dispose()
            End If
        End If
    End Sub

#End Region

End Class

End Namespace
