' Drives the debtor-account pickers on the transaction form and the smaller widgets around them.
' Each of the two owner-drawn combos lists AccountEntry items from its own list, in the same order
' as the combo's Items. Picking the "create" entry opens the debtor-account dialog, then refills
' the combo and selects the new account, or falls back to the previous real choice kept in the
' combo's Tag. The chosen account type depends on the paired account combo, whose item Group and
' Name decide both the type and whether an empty debtor account passes validation. The rest keeps
' the payer name and INN, the auto-basing text, closing with unsaved attached files, the
' collateral selection and help tooltips in step.
Imports System.Text
Imports GARTARO.Data.CS.AttachedFile
Imports GARTARO.Data.CS.BankruptcyEstate.SelectionCollateralProperty
Imports GARTARO.Data.CS.Debtor.Forms
Imports GARTARO.Data.CS.Debtor.Model
Imports Interop.Datamart
Imports OBVEVO
Imports OBVEVO.Common
Imports OBVEVO.Common.Validation
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.UIBase

Namespace ManagerProcedureForms
Partial Public Class AccountTransactionForm
    Inherits Form

#Region "DebtorAccount"

    ''' <summary>
    ''' Paints one item of either debtor-account combo. The text is drawn by hand, so the
    ''' AccountEntry at e.Index must exist in the matching list.
    ''' </summary>
    Private Sub DrawAccountItem(sender As Object, e As DrawItemEventArgs) Handles cmbDebtorAccountTarget.DrawItem, cmbDebtorAccountSource.DrawItem

        e.DrawBackground()

        If e.Index >= 0 Then

            Dim combo As ComboBox = CType(sender, ComboBox)

            Dim items As List(Of AccountEntry)
            ' The target combo draws from _debtorAccountItems and every other sender from
            ' _accountItems. Each list must mirror its combo's Items, or the wrong entry is drawn.
            If combo Is cmbDebtorAccountTarget Then
                items = _debtorAccountItems
            Else
                items = _accountItems
            End If

            Dim acc As AccountEntry = items(e.Index)

            ' An entry with no row that is not the empty entry is the "create" entry. It is drawn
            ' underlined in blue, like a link.
            If acc.DebtorAccount Is Nothing AndAlso Not acc.IsEmpty Then
                Using underlineFont As New Font(combo.Font, FontStyle.Underline)
                    e.Graphics.DrawString(acc.ToString(),
                                          underlineFont,
                                          Brushes.Blue,
                                          e.Bounds)
                End Using
            Else
                Using foreBrush As New SolidBrush(e.ForeColor)
                    e.Graphics.DrawString(acc.ToString(),
                                          combo.Font,
                                          foreBrush,
                                          e.Bounds)
                End Using
            End If

            If (e.State And DrawItemState.Selected) = DrawItemState.Selected Then
                combo.GetItemText(combo.Items(e.Index))
            End If
        End If

        e.DrawFocusRectangle()
    End Sub

    ''' <summary>
    ''' Runs for both debtor-account combos. A real or empty selection is remembered in Tag. The
    ''' "create" entry opens the debtor-account dialog and replaces itself with the created account,
    ''' or with the remembered one.
    ''' </summary>
    Private Sub AccountSelectionChanged(sender As Object, e As EventArgs) Handles cmbDebtorAccountTarget.SelectedIndexChanged, cmbDebtorAccountSource.SelectedIndexChanged

        Dim comboBox As ComboBox = CType(sender, ComboBox)

        If comboBox.SelectedItem IsNot Nothing Then
            Dim selectedItem = CType(comboBox.SelectedItem, AccountEntry)

            ' Only the "create" entry takes this branch. Choosing it never stays selected: the
            ' code below always sets a different SelectedItem.
            If selectedItem.DebtorAccount Is Nothing AndAlso Not selectedItem.IsEmpty Then
                Dim debtorAccountBridge As New DebtorAccountBridge

                ' This unattached row only carries the account type into the dialog. After OK it
                ' is swapped for the row in the data set with the same id, or for Nothing if none
                ' matches.
                Dim selectedAccountRow = CType(_debtorAccountDataSet.DeptorAccount.NewRow(), DeptorAccountDS.DeptorAccountRow)

                Dim sf As Guid = CType(AMABaseController.Instance, MainController).AMAState.ManProcId
                Dim ownerForm As New FormDebtorAccount(LicenseManager2.CurrentLicense.license_id, WorkspaceState.MaxSupportDate, debtorAccountBridge, _debtorAccountDataSet, sf, GetManProcRow.deptor_id, WorkspaceState.CurrentUser.Id, False, False, False)

                ' The type comes from the paired account combo. With nothing picked there, it is
                ' the enum's zero value.
                selectedAccountRow.account_type = CInt(GetAccountType(comboBox))

                ownerForm.DebtorBankAccount = DebtorAccountHelper.GetDebtorBankAccount(selectedAccountRow)

                If ownerForm.ShowDialog() = DialogResult.OK Then
                    selectedAccountRow = _debtorAccountDataSet.DeptorAccount.FirstOrDefault(Function(lExp) lExp.deptor_account_id = selectedAccountRow.deptor_account_id)
                End If
                ownerForm.Dispose()
                ' A cancelled dialog, a missing row or an empty id restores the previous real
                ' selection from Tag.
                If selectedAccountRow Is Nothing OrElse selectedAccountRow.Isdeptor_account_idNull() OrElse
                    selectedAccountRow.deptor_account_id = Guid.Empty Then
                    comboBox.SelectedItem = comboBox.Tag
                Else
                    ' For bank-fee payments, an active new account makes its bank the payer. Null
                    ' name or INN columns become empty strings.
                    If FormSettings.FormTransactionType = PaymentKind.IsBankFee AndAlso selectedAccountRow.is_active Then
                        Dim bank_fullname As String = String.Empty
                        Dim bank_inn As String = String.Empty
                        If Not selectedAccountRow.Isbank_fullnameNull() Then
                            bank_fullname = selectedAccountRow.bank_fullname
                        End If
                        If Not selectedAccountRow.Isbank_innNull() Then
                            bank_inn = selectedAccountRow.bank_inn
                        End If
                        SetPayer(bank_fullname, bank_inn)
                    End If

                    ' If the paired account combo is still unset, it is filled and pointed at the
                    ' new account's type. This is what lets the type check below match.
                    If sender Is cmbDebtorAccountSource AndAlso cmbAccountSource.SelectedItem Is Nothing Then
                        DataUtils.FillAccountCombo(cmbAccountSource, _manProcId)
                        SelectAccountByType(cmbAccountSource, CType(CInt(selectedAccountRow.account_type), DBCommon.AccountTypeEnum))
                    End If

                    If sender Is cmbDebtorAccountTarget AndAlso cmbAccountTarget.SelectedItem Is Nothing Then
                        DataUtils.FillAccountCombo(cmbAccountTarget, _manProcId)
                        SelectAccountByType(cmbAccountTarget, CType(CInt(selectedAccountRow.account_type), DBCommon.AccountTypeEnum))
                    End If

                    ' The new account is offered only when its type equals the type of the paired
                    ' account combo. Otherwise the previous selection is restored.
                    If CInt(GetAccountType(comboBox)) = selectedAccountRow.account_type Then

                        ' The combo is rebuilt so that the new row gets an AccountEntry. The
                        ' refreshed list is then searched by id for that entry.
                        FillAccountComboBox(comboBox, CType(CInt(selectedAccountRow.account_type), DBCommon.AccountTypeEnum), True)

                        Dim accounts As List(Of AccountEntry)
                        If comboBox Is cmbDebtorAccountTarget Then
                            accounts = _debtorAccountItems
                        Else
                            accounts = _accountItems
                        End If

                        Dim findDebitDa As AccountEntry = (From lExp In accounts
                                                           Where lExp.DebtorAccount IsNot Nothing AndAlso
                                                                 lExp.DebtorAccount.deptor_account_id = selectedAccountRow.deptor_account_id).FirstOrDefault()

                        If findDebitDa IsNot Nothing Then
                            comboBox.SelectedItem = findDebitDa
                        End If

                    Else
                        comboBox.SelectedItem = comboBox.Tag
                    End If
                End If

            Else
                ' Tag always holds the last non-"create" entry the user picked, including the
                ' empty one.
                comboBox.Tag = selectedItem
            End If
            btnOk.Enabled = ValidateForm()
        End If

    End Sub

    ''' <summary>
    ''' Maps the Group of the paired account combo's selected item to an account type. For example,
    ''' Group "3" gives Pledge. Any group other than 1, 3 or 4, or no selection, gives the enum's
    ''' zero value.
    ''' </summary>
    Private Function GetAccountType(combo As ComboBox) As DBCommon.AccountTypeEnum
        Dim result As DBCommon.AccountTypeEnum
        Dim accountCombo As ComboBox
        If combo Is cmbDebtorAccountTarget Then
            accountCombo = cmbAccountTarget
        Else
            accountCombo = cmbAccountSource
        End If

        If accountCombo.SelectedItem Is Nothing Then
            result = Nothing
        Else
            Dim accountType As DBCommon.AccountTypeEnum = Nothing
            ' The group goes through CStr and then CDbl. A group that is not numeric throws here
            ' instead of falling through.
            Dim group As String = CStr(CType(accountCombo.SelectedItem, DataUtils.NameIdComboItem).Group)
            If CDbl(group) = 1 Then
                accountType = DBCommon.AccountTypeEnum.Main
            ElseIf CDbl(group) = 3 Then
                accountType = DBCommon.AccountTypeEnum.Pledge
            ElseIf CDbl(group) = 4 Then
                accountType = DBCommon.AccountTypeEnum.Earnest
            End If
            result = accountType
        End If
        Return result
    End Function

    ''' <summary>
    ''' An empty debtor account is rejected only when the paired account combo shows one of the
    ''' three named accounts that need a concrete debtor account. Any other selection, including
    ''' nothing, passes and is marked valid.
    ''' </summary>
    Private Function ValidateAccountCombo(context As ValidationContext, combo As ComboBox) As Boolean
        Dim entry As AccountEntry = CType(combo.SelectedItem, AccountEntry)
        Dim isValid As Boolean = True

        If entry IsNot Nothing AndAlso entry.IsEmpty Then
            Dim accountCombo As New ComboBox()
            If combo Is cmbDebtorAccountTarget Then
                accountCombo = cmbAccountTarget
            Else
                accountCombo = cmbAccountSource
            End If

            If accountCombo.SelectedIndex <> -1 Then
                Dim accountName As String = CType(accountCombo.Items(accountCombo.SelectedIndex), DataUtils.NameIdComboItem).Name
                ' These are the same three names that SelectAccountByType maps to Main, Earnest
                ' and Pledge.
                isValid = accountName <> "Основной" AndAlso accountName <> "Задатки" AndAlso accountName <> "Залоговый"
            End If

            If isValid Then
                context.MarkValid(combo)
            Else
                context.MarkError(combo, "Значение не может быть пустым")
            End If
        Else
            context.MarkValid(combo)
        End If

        Return isValid
    End Function

    ''' <summary>
    ''' Selects the entry whose row has the given id. If none matches, the selection is left
    ''' untouched. The empty and "create" entries never match because they have no row.
    ''' </summary>
    Private Sub SelectAccountById(combo As ComboBox, accountId As Guid)
        Dim items As List(Of AccountEntry)
        If combo Is cmbDebtorAccountTarget Then
            items = _debtorAccountItems
        Else
            items = _accountItems
        End If

        Dim entry As AccountEntry = items.FirstOrDefault(Function(lExp) lExp.DebtorAccount IsNot Nothing AndAlso lExp.DebtorAccount.deptor_account_id = accountId)

        If entry IsNot Nothing Then
            combo.SelectedItem = entry
        End If
    End Sub

#End Region

#Region "Payer"

    ''' <summary>
    ''' A person contact gives a full name built from first, middle and last name, with null parts
    ''' treated as empty. Other contacts give the last name, else the short name. A contact with no
    ''' type leaves the name as Nothing. A null contact clears both payer fields.
    ''' </summary>
    Private Sub FillPayerFromContact(contact As ContactDS.ContactRow)
        If contact Is Nothing Then
            SetPayer(String.Empty, String.Empty)
            Exit Sub
        End If

        Dim payerName As String = Nothing
        Dim payerInn As String = Nothing

        If Not contact.Istype_idNull() Then
            If contact.type_id = DBCommon.GetGuid(DBCommon.ContactType.Person) Then
                Dim firstName As String = String.Empty
                Dim middleName As String = String.Empty
                Dim lastName As String = String.Empty

                If Not contact.IsfirstnameNull() Then
                    firstName = contact.firstname
                End If
                If Not contact.IsmiddlenameNull() Then
                    middleName = contact.middlename
                End If
                If Not contact.IslastnameNull() Then
                    lastName = contact.lastname
                End If

                payerName = StringUtils.FullName(firstName, middleName, lastName)
            ElseIf Not contact.IslastnameNull() Then
                payerName = contact.lastname
            ElseIf Not contact.IsshortnameNull() Then
                payerName = contact.shortname
            End If
        End If

        If Not contact.IsinnNull() Then
            payerInn = contact.inn
        End If

        SetPayer(payerName, payerInn)
    End Sub

    ''' <summary>
    ''' The name is shown in tbPayer, while the INN is only kept in _payerInn.
    ''' </summary>
    Private Sub SetPayer(payerName As String, payerInn As String)
        tbPayer.Text = payerName
        _payerInn = payerInn
    End Sub

#End Region

    ''' <summary>
    ''' Selects the first item whose name matches the given type: Main, Earnest or Pledge. For any
    ''' other type, or with no matching item, the selection stays as it was.
    ''' </summary>
    Private Sub SelectAccountByType(combo As ComboBox, accountType As DBCommon.AccountTypeEnum)
        For i As Integer = 0 To combo.Items.Count - 1
            Dim item As DataUtils.NameIdComboItem = CType(combo.Items(i), DataUtils.NameIdComboItem)

            If item.Name.Equals("Основной") AndAlso accountType = DBCommon.AccountTypeEnum.Main Then
                combo.SelectedIndex = i
                Exit Sub
            End If

            If item.Name.Equals("Задатки") AndAlso accountType = DBCommon.AccountTypeEnum.Earnest Then
                combo.SelectedIndex = i
                Exit Sub
            End If

            If item.Name.Equals("Залоговый") AndAlso accountType = DBCommon.AccountTypeEnum.Pledge Then
                combo.SelectedIndex = i
                Exit Sub
            End If
        Next
    End Sub

#Region "Auto basing"
    ''' <summary>
    ''' Turning auto-basing on stores the user's own text in _claimNameText, so that turning it off
    ''' brings that text back. The placeholder text and the auto text are not stored, so they are
    ''' never restored as user input.
    ''' </summary>
    Private Sub ToggleBasingText(sender As Object, e As EventArgs) Handles cbAutoBasing.CheckedChanged
        If cbAutoBasing.Checked Then
            tbPaymentBasing.ReadOnly = True
            If tbPaymentBasing.Text <> "Тип_документа № Номер_документа Вид_расхода/Источник_поступления (Примечание)" AndAlso tbPaymentBasing.Text <> _autoBasingInfo Then
                _claimNameText = tbPaymentBasing.Text
            End If
            tbPaymentBasing.Text = _autoBasingInfo
        Else
            tbPaymentBasing.ReadOnly = False
            tbPaymentBasing.Text = _claimNameText
        End If
        tbPaymentBasing.Focus()
    End Sub
#End Region

#Region "Attached Files"
    ''' <summary>
    ''' Warns only when the dialog closes with Cancel and the attached-files tab has unsaved
    ''' changes. If the user declines, closing is cancelled.
    ''' </summary>
    Private Sub ConfirmFormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If DialogResult = DialogResult.OK Then Exit Sub
        If DialogResult <> DialogResult.Cancel Then Exit Sub
        If _attachedFile Is Nothing Then Exit Sub
        If Not _attachedFile.HaveChanges Then Exit Sub

        If Not Alert.YesNo(Me, "Изменения на вкладке ""Приложенные файлы"" будут утеряны, продолжить?") Then
            e.Cancel = True
            Exit Sub
        End If

        ' CancelChanges returns the names of files it could not delete. An empty list lets the
        ' form close.
        Dim undeletedFiles2 As List(Of String) = _attachedFile.CancelChanges()

        If undeletedFiles2.Count > 0 Then
            Dim sb As New StringBuilder()

            For Each item As String In undeletedFiles2
                ' Each name goes on its own line, after a dash and a non-breaking space.
                sb.AppendFormat("{0}-{1}{2}", vbNewLine, ChrW(160), item)
            Next

            If Not Alert.YesNo(Me, String.Format("Не удалось удалить файл с именем: {1}{0}" +
                                                 "Возможно файл открыт или используется в другом приложении.{0}{0}" +
                                                 "Оставить и закрыть окно?",
                                                 vbNewLine, sb.ToString())) Then
                ' When the user chooses to stay, the file list is rebound to reflect the rollback,
                ' and closing is stopped.
                BindAttachedFiles()

                e.Cancel = True
                Exit Sub
            End If
        End If

    End Sub
#End Region

#Region "Mortgaged Property list"
    ''' <summary>
    ''' The link to pick property is usable only while the box is checked. The claim rows are synced
    ''' on every toggle.
    ''' </summary>
    Private Sub OnMortgagedPropertyCheckChanged(sender As Object, e As EventArgs) Handles cbMortgagedProperty.CheckedChanged
        linkMortgagedProperty.Enabled = cbMortgagedProperty.Checked
        SyncClaimRows(PropertyKind.MortgagedProperty)
    End Sub

    ''' <summary>
    ''' A Nothing result keeps the earlier _selectionList and link text. Only a returned list is
    ''' stored, reported to statistics and used to relabel the link.
    ''' </summary>
    Private Sub OpenCollateralSelection(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles linkMortgagedProperty.LinkClicked

        Dim selectionList = CType(SelectionCollateralPropertyController.OpenFormSelectionCollateralProperty(GetSelectionList, Me), List(Of SelectionInfo))

        If selectionList IsNot Nothing Then
            _selectionList = selectionList
            DMStatisticSender.Instance.SendStatisticByManprocId(DB.g_Connection, _manProcId, DMStatisticSections.FormSelectionCollateralPropertySaveClick, Nothing)

            linkMortgagedProperty.Text = SelectionCollateralPropertyController.GetLinkTextBySelected(GetSelectionList)
        End If
    End Sub
#End Region

#Region "Confirm Help"
    ''' <summary>
    ''' Shows a control's tooltip on a left click, 10 px right of and below the cursor, for 10
    ''' seconds. Hiding it first makes a repeat click restart it. Controls without tooltip text do
    ''' nothing.
    ''' </summary>
    Private Sub ShowHelpTooltip(sender As Object, e As MouseEventArgs) Handles pbMortgagedProperty.MouseClick, pbConfirmedHelp.MouseClick
        If e.Button <> MouseButtons.Left Then
            Exit Sub
        End If

        Dim label = TryCast(sender, Control)

        If label Is Nothing Then
            Exit Sub
        End If

        Dim tipText = Me.ttHelp.GetToolTip(label)

        If String.IsNullOrEmpty(tipText) Then
            Exit Sub
        End If

        Me.ttHelp.Hide(Me)
        Me.ttHelp.Show(tipText, label, e.X + 10, e.Y + 10, 10000)

    End Sub

    Private Sub HideTooltip(sender As Object, e As EventArgs) Handles pbMortgagedProperty.MouseLeave, pbConfirmedHelp.MouseLeave
        Me.ttHelp.Hide(Me)
    End Sub
#End Region

#Region "ReportPreview"
    Private Sub ResetPaymentForm(sender As Object, e As EventArgs) Handles cbReportShown.CheckedChanged
        UpdateReportFlag()
    End Sub
#End Region

    ''' <summary>
    ''' Holds the form's AccountSettingFlags as a bit set, together with the transaction kind that
    ''' the bank-fee branch above checks.
    ''' </summary>
    Public Class FormOptions

        Public Property FormSettingFlags As AccountSettingFlags

        Public Property FormTransactionType As PaymentKind

        Public ReadOnly Property IsEmptySettingFlags As Boolean
            Get
                Return FormSettingFlags = AccountSettingFlags.None
            End Get
        End Property

        Public Sub AddSettingFlag(flag As AccountSettingFlags)
            ' Adding sets bits with Or, so repeating it has no effect. Removing clears them with
            ' And Not. For example, adding flag 2 to flags 1 gives 3, and removing 1 gives 2.
            FormSettingFlags = FormSettingFlags Or flag
        End Sub

        Public Sub RemoveSettingFlag(flag As AccountSettingFlags)
            FormSettingFlags = FormSettingFlags And Not flag
        End Sub
    End Class

    ''' <summary>
    ''' There are three kinds of entry: a real account (a row), the empty entry (no row, IsEmpty)
    ''' and the "create" entry (no row, not empty).
    ''' </summary>
    Private Class AccountEntry

        Public Property IsEmpty As Boolean

        Public Property DebtorAccount As DeptorAccountDS.DeptorAccountRow

        ''' <summary>The account's id; Guid.Empty for the empty entry.</summary>
        Public ReadOnly Property Id As Guid
            Get
                Return If(DebtorAccount Is Nothing, Guid.Empty, DebtorAccount.deptor_account_id)
            End Get
        End Property

        Public Sub New(account As DeptorAccountDS.DeptorAccountRow, Optional emptyItem As Boolean = False)
            Me.DebtorAccount = account
            Me.IsEmpty = emptyItem

            ' A missing bank name is filled in from the account's contact by writing it into the
            ' shared data row. This takes the first contact row, so an id with no contact fails
            ' here.
            If Me.DebtorAccount IsNot Nothing AndAlso (Me.DebtorAccount.Isbank_fullnameNull() OrElse String.IsNullOrEmpty(Me.DebtorAccount.bank_fullname)) Then
                Dim contact As ContactDS.ContactRow = ContactBO.GetById(Me.DebtorAccount.account_contact_id, Nothing, Nothing).Contact(0)
                Me.DebtorAccount.bank_fullname = contact.ContactFullName
            End If
        End Sub

        ''' <summary>
        ''' The empty entry shows as blank and the "create" entry as the create prompt. A real
        ''' account shows as bank name, a dash and the account number, marked if the account is
        ''' closed or, failing that, blocked.
        ''' </summary>
        Public Overrides Function ToString() As String
            If Me.DebtorAccount Is Nothing Then
                If IsEmpty Then
                    Return String.Format("")
                Else
                    Return String.Format("Создать...")
                End If
            End If

            Dim pattern As String = String.Empty
            If Me.DebtorAccount.is_close Then
                pattern = "{0} - {1} (счёт закрыт)"
            ElseIf Me.DebtorAccount.is_blocked Then
                pattern = "{0} - {1} (счёт заблокирован)"
            Else
                pattern = "{0} - {1}"
            End If
            Return String.Format(pattern, Me.DebtorAccount.bank_fullname, Me.DebtorAccount.account)
        End Function
    End Class

End Class
End Namespace
