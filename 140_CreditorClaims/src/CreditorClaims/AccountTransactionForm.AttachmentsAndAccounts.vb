' Runs the attachments tab, the two debtor-account pickers, the automatic payment-basis toggle,
' the close confirmation, the collateral selection link and the help tooltips of the account
' transaction dialog. Attachment handlers first run an enterprise permission check, then hand the
' work to _attachedFiles and rebuild the list through BindAttachedFiles; the preview follows the
' list selection. Each debtor-account combo is paired with a category combo and with a list of
' AccountItem2 entries in the same order as its items: target uses cmbAccountTarget and
' _claimItemsA, source uses cmbAccountSource and _claimItemsB. Drawing, selection, type lookup and
' validation all resolve through that pairing, and each combo's Tag keeps its last real selection
' so a failed "create" can revert to it.
Option Strict Off
Imports log4net
Imports OBVEVO.Common
Imports OBVEVO.Common.Validation
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.UIBase
Imports GARTARO.Common.CS
Imports GARTARO.UserPermission
Imports GARTARO.Data.CS.AttachedFile
Imports GARTARO.Data.CS.Debtor.Forms
Imports GARTARO.Data.CS.Debtor.Model
Imports GARTARO.Data.CS.BankruptcyEstate.SelectionCollateralProperty
Imports Interop.Datamart

Namespace CreditorClaims
Partial Public Class AccountTransactionForm
    Inherits System.Windows.Forms.Form

#Region "States"

    ' Собственно, связанное приложение файла

#End Region
#Region "Attached files"
    ''' <summary>
    ''' Holds the bitmap shown in pbAttachedFile while an image file is selected. UpdatePreview
    ''' disposes it once a replacement has been assigned, so only the current preview stays alive.
    ''' </summary>
    Private _attachedPreviewImage As Image

    ''' <summary>
    ''' Hover feedback for the open-folder label: it swaps to the alternate icon and greys the text,
    ''' and the Leave handler below restores the normal icon and black text.
    ''' </summary>
    Private Sub OnFolderLabelEnter(ByVal sender As Object, ByVal e As EventArgs) Handles lblOpenAttachFolder.MouseEnter
        Dim lb As Label = DirectCast(sender, Label)
        lb.Image = IconList.GetImage("TOpenFolder2.png")
        lb.ForeColor = Color.DarkGray
    End Sub
    Private Sub OnFolderLabelLeave(ByVal sender As Object, ByVal e As EventArgs) Handles lblOpenAttachFolder.MouseLeave
        Dim lb As Label = DirectCast(sender, Label)
        lb.Image = IconList.GetImage("TOpenFolder.png")
        lb.ForeColor = Color.Black
    End Sub
    ''' <summary>
    ''' Same hover pattern for the delete label, with the TDelete icons.
    ''' </summary>
    Private Sub OnDeleteLabelEnter(ByVal sender As Object, ByVal e As EventArgs) Handles lblDelete.MouseEnter
        Dim lb As Label = DirectCast(sender, Label)
        lb.Image = IconList.GetImage("TDelete2.png")
        lb.ForeColor = Color.DarkGray
    End Sub

    Private Sub OnDeleteLabelLeave(ByVal sender As Object, ByVal e As EventArgs) Handles lblDelete.MouseLeave
        Dim lb As Label = DirectCast(sender, Label)
        lb.Image = IconList.GetImage("TDelete.png")
        lb.ForeColor = Color.Black
    End Sub
    ''' <summary>
    ''' In enterprise mode adding files needs the Create right for the project group. If the check
    ''' itself throws, the error is only logged and the add goes ahead.
    ''' </summary>
    Private Sub OnAddAttachmentClicked(ByVal sender As Object, ByVal e As EventArgs) Handles lblAdd.Click
        Try
            If Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Create) Then
                Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel)
                Exit Sub
            End If
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
        End Try

        ' AddAttachedFile returns the names of the files just added. After the list is rebuilt,
        ' the first stored file whose name is among them is selected, which also refreshes the
        ' preview.
        Dim addedFiles = _attachedFiles.AddAttachedFile
        If addedFiles.Count > 0 Then
            BindAttachedFiles()
            lbAttachedFiles.SelectedItem = Me._attachedFiles.FileList.Find(Function(fileInfo) addedFiles.Contains(fileInfo.Name))
        End If

    End Sub
    ''' <summary>
    ''' Printing uses the same Create-right check as adding. It prints only when a file is selected
    ''' and does nothing otherwise.
    ''' </summary>
    Private Sub OnPrintAttachmentClicked(ByVal sender As Object, ByVal e As EventArgs) Handles lblPrintFile.Click
        Try
            If Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Create) Then
                Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel)
                Exit Sub
            End If
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
        End Try

        If lbAttachedFiles.SelectedItem IsNot Nothing Then
            DirectCast(lbAttachedFiles.SelectedItem, AttachedFileInfo).TryPrintFile()
        End If
    End Sub
    ''' <summary>
    ''' The folder is opened only once the transaction has an id. While _transactionId is Guid.Empty
    ''' the click is ignored.
    ''' </summary>
    Private Sub OnOpenFolderClicked(ByVal sender As Object, ByVal e As EventArgs) Handles lblOpenAttachFolder.Click
        If _transactionId <> Guid.Empty Then
            _attachedFiles.OpenAttachedFileFolder()
        End If
    End Sub
    ''' <summary>
    ''' Deleting needs the Delete right. It then asks for confirmation, showing the selected file's
    ''' name, before removing the file from storage and rebuilding the list.
    ''' </summary>
    Private Sub OnDeleteAttachmentClicked(ByVal sender As Object, ByVal e As EventArgs) Handles lblDelete.Click
        Try
            If Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Delete) Then
                Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel)
                Exit Sub
            End If
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
        End Try

        If lbAttachedFiles.SelectedItem IsNot Nothing AndAlso Alert.YesNo(Me, String.Format("Удалить файл {0} из файлового хранилища?", DirectCast(lbAttachedFiles.SelectedItem, AttachedFileInfo).Name)) Then
            _attachedFiles.RemoveAttachedFile(DirectCast(lbAttachedFiles.SelectedItem, AttachedFileInfo))
            BindAttachedFiles()
        End If
    End Sub

    ''' <summary>
    ''' Adds one list entry per file found directly in folderPath; subfolders are not searched.
    ''' DirectoryInfo.GetFiles throws if the folder does not exist.
    ''' </summary>
    Private Sub LoadAttachedFiles(ByVal folderPath As String)
        Dim fi_di As New System.IO.DirectoryInfo(folderPath)

        For Each _file As System.IO.FileInfo In fi_di.GetFiles()
            lbAttachedFiles.Items.Add(New OBVEVO.Data.BO.Mail.ItemListFile(_file.FullName))
        Next _file
    End Sub

    ''' <summary>
    ''' On each selection change an image file is loaded into a fresh Bitmap, and any other file
    ''' shows the generic preview icon. An empty selection leaves the current preview untouched.
    ''' </summary>
    Private Sub UpdatePreview(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lbAttachedFiles.SelectedIndexChanged
        If lbAttachedFiles.SelectedItem IsNot Nothing Then
            Dim SelectedAttachedFile As AttachedFileInfo = DirectCast(lbAttachedFiles.SelectedItem, AttachedFileInfo)
            Dim oldPreview As Image = _attachedPreviewImage
            If SelectedAttachedFile.IsImage Then
                ' The Bitmap copy lets both the stream and the decoded image be closed right away.
                ' An Image read by FromStream needs its stream kept open, so the copy is what
                ' allows the file to be released.
                Using fs As New System.IO.FileStream(SelectedAttachedFile.Info.FullName, System.IO.FileMode.Open)
                    Using img As Image = System.Drawing.Image.FromStream(fs)
                        _attachedPreviewImage = New System.Drawing.Bitmap(img)
                    End Using
                End Using
                Me.pbAttachedFile.Image = _attachedPreviewImage
            Else
                Me.pbAttachedFile.Image = IconList.GetImage("preview.png")
                _attachedPreviewImage = Nothing
            End If
            ' The old bitmap is disposed only after the picture box has been given its
            ' replacement, so the control is never left holding a disposed image.
            If oldPreview IsNot Nothing Then oldPreview.Dispose()
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Owner-draw for both debtor-account combos. The text comes from the paired AccountItem2 list
    ''' by e.Index, so that list must stay in the same order as the combo's Items.
    ''' </summary>
    Private Sub OnDrawAccountItem(sender As Object, e As DrawItemEventArgs) Handles cmbDebtorAccountTarget.DrawItem, cmbDebtorAccountSource.DrawItem
        Dim cmb As ComboBox
        Dim items As List(Of AccountItem2)

        ' Events drawing rectangle
        e.DrawBackground()

        If e.Index >= 0 Then

            cmb = DirectCast(sender, ComboBox)
            items = If(cmb Is cmbDebtorAccountTarget, _claimItemsA, _claimItemsB)

            ' Remember information about combo box items in class, because they not saved in Items
            ' We can set or get current item of the combo box after sorted only
            Dim cmboInfo As AccountItem2 = items.Item(e.Index)

            ' The "create" entry, which has no account and is not the blank entry, is drawn
            ' underlined in blue like a link. Real accounts and the blank entry use the normal
            ' foreground colour.
            If cmboInfo.DebtorAccount Is Nothing AndAlso Not cmboInfo.IsEmpty Then
                Using underlineFont As New Font(cmb.Font, FontStyle.Underline)
                    e.Graphics.DrawString(cmboInfo.ToString, underlineFont, Brushes.Blue, e.Bounds)
                End Using
            Else
                Using foreBrush As New SolidBrush(e.ForeColor)
                    e.Graphics.DrawString(cmboInfo.ToString, cmb.Font, foreBrush, e.Bounds)
                End Using
            End If

            If (e.State And DrawItemState.Selected) = DrawItemState.Selected Then
                ' Get Text from Item in ComboBox
                cmb.GetItemText(cmb.Items.Item(e.Index))
            End If

        End If

        ' Events drawing rectangle
        e.DrawFocusRectangle()
    End Sub

    ''' <summary>
    ''' Picking the "create" entry opens the debtor account dialog on a new row that has not been
    ''' added to the table. Picking any other entry just records it in Tag as the fallback for a
    ''' failed create.
    ''' </summary>
    Private Sub OnAccountComboChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbDebtorAccountTarget.SelectedIndexChanged, cmbDebtorAccountSource.SelectedIndexChanged

        Dim cmbDebtorAcc As ComboBox = DirectCast(sender, ComboBox)

        If cmbDebtorAcc.SelectedItem IsNot Nothing Then

            Dim selectedItem As AccountItem2 = DirectCast(cmbDebtorAcc.SelectedItem, AccountItem2)
            If selectedItem.DebtorAccount Is Nothing AndAlso Not selectedItem.IsEmpty Then

                Dim debtorAccountForm As FormDebtorAccount
                Dim selectedAccount As DeptorAccountDS.DeptorAccountRow
                Dim accountBridge As New DebtorAccountBridge

                ' NewRow only builds a detached row. It ends up in _debtorAccountData only if the
                ' dialog adds it.
                selectedAccount = CType(_debtorAccountData.DeptorAccount.NewRow, DeptorAccountDS.DeptorAccountRow)

                Dim manProcId = DirectCast(OBVEVO.UIBase.AMABaseController.Instance, MainController).AMAState.ManProcId

                debtorAccountForm = New FormDebtorAccount(LicenseManager2.CurrentLicense.license_id, WorkspaceState.MaxSupportDate,
                                                accountBridge, _debtorAccountData, manProcId, GetManProcRow.deptor_id, WorkspaceState.CurrentUser.Id, False, False, False)

                ' The new account's type is preset from the paired category combo. For example, a
                ' category whose Group is 3 presets Pledge.
                selectedAccount.account_type = GetAccountType(cmbDebtorAcc)
                debtorAccountForm.DebtorBankAccount = DebtorAccountHelper.GetDebtorBankAccount(selectedAccount)

                If debtorAccountForm.ShowDialog = Windows.Forms.DialogResult.OK Then
                    ' After OK the table is searched for this same row instance by reference. If
                    ' the dialog did not add it, the result is Nothing and the selection is
                    ' reverted below.
                    selectedAccount = _debtorAccountData.DeptorAccount.FirstOrDefault(Function(r) r Is selectedAccount)
                End If
                debtorAccountForm.Dispose()

                ' A missing row or a row without a saved id restores the previous real entry from
                ' Tag. Setting SelectedItem raises this handler again, which then only re-stores
                ' Tag.
                If selectedAccount Is Nothing OrElse selectedAccount.Isdeptor_account_idNull OrElse selectedAccount.deptor_account_id = Guid.Empty Then
                    cmbDebtorAcc.SelectedItem = cmbDebtorAcc.Tag
                Else

                    ' For bank-fee transactions the payer field takes the new account's bank name,
                    ' but only when the account is active.
                    If Me.FormSettings.FormTransactionType = TransactionFlags.IsBankFee Then
                        If selectedAccount.is_active Then
                            tbPayer.Text = selectedAccount.bank_fullname
                        End If
                    End If

                    ' If no category was chosen yet, the category combo is filled and set to match
                    ' the new account's type, so GetAccountType below can find it.
                    If sender Is cmbDebtorAccountSource AndAlso cmbAccountSource.SelectedItem Is Nothing Then
                        OBVEVO.DataUtils.FillAccountCombo(cmbAccountSource, _manProcId)
                        SelectAccountByType(cmbAccountSource, CType(selectedAccount.account_type, OBVEVO.Data.DBCommon.AccountTypeEnum))
                    End If
                    If sender Is cmbDebtorAccountTarget AndAlso cmbAccountTarget.SelectedItem Is Nothing Then
                        OBVEVO.DataUtils.FillAccountCombo(cmbAccountTarget, _manProcId)
                        SelectAccountByType(cmbAccountTarget, CType(selectedAccount.account_type, OBVEVO.Data.DBCommon.AccountTypeEnum))
                    End If


                    ' The combo is rebound and the new entry selected only when the category type
                    ' matches the type saved on the account. If the dialog changed the type, the
                    ' previous entry is restored instead.
                    If GetAccountType(cmbDebtorAcc) = selectedAccount.account_type Then
                        BindAccountComboBox(cmbDebtorAcc, CType(selectedAccount.account_type, OBVEVO.Data.DBCommon.AccountTypeEnum), True)
                        ' Finds the item whose row is the same instance as the newly created
                        ' account.
                        Dim result = If(cmbDebtorAcc Is cmbDebtorAccountTarget, _claimItemsA, _claimItemsB).Where(Function(row) row.DebtorAccount Is selectedAccount).FirstOrDefault
                        If result IsNot Nothing Then cmbDebtorAcc.SelectedItem = result
                    Else
                        cmbDebtorAcc.SelectedItem = cmbDebtorAcc.Tag
                    End If
                End If
            Else
                'reset tag
                cmbDebtorAcc.Tag = selectedItem
            End If

            ' The OK button is re-evaluated after every real selection change, whichever branch
            ' ran.
            btnOk.Enabled = ValidateTransaction()
        End If
    End Sub

    ''' <summary>
    ''' Reads the Group of the category combo paired with the given debtor combo: 1 gives Main, 3
    ''' gives Pledge, 4 gives Earnest. Any other Group, or no category selected, gives Undefined.
    ''' </summary>
    Private Function GetAccountType(cmbAccount As ComboBox) As OBVEVO.Data.DBCommon.AccountTypeEnum
        Dim cmb = If(cmbAccount Is cmbDebtorAccountTarget, cmbAccountTarget, cmbAccountSource)
        If cmb.SelectedItem Is Nothing Then
            Return OBVEVO.Data.DBCommon.AccountTypeEnum.Undefined
        Else
            Dim result As OBVEVO.Data.DBCommon.AccountTypeEnum = OBVEVO.Data.DBCommon.AccountTypeEnum.Undefined

            ' Group is turned into a string, and under Option Strict Off it is compared with the
            ' integer cases, so "4" matches Case 4.
            Dim accCategoryId = CStr(DirectCast(cmb.SelectedItem, OBVEVO.DataUtils.NameIdComboItem).Group)
            Select Case accCategoryId
                Case 1 : result = OBVEVO.Data.DBCommon.AccountTypeEnum.Main
                Case 3 : result = OBVEVO.Data.DBCommon.AccountTypeEnum.Pledge
                Case 4 : result = OBVEVO.Data.DBCommon.AccountTypeEnum.Earnest
            End Select
            Return result
        End If
    End Function

    ''' <summary>
    ''' Flags an error only when the blank entry is selected and the paired category is one of the
    ''' three named categories that need an account. Every other case marks the combo valid and
    ''' returns True.
    ''' </summary>
    Private Function ValidateAccountCombo(ctx As ValidationContext, cmbAccount As ComboBox) As Boolean
        Dim cmbInfo = DirectCast(cmbAccount.SelectedItem, AccountItem2)
        Dim checkAccount As Boolean = True

        ' Валидация и выделение ошибки контролом 
        If cmbInfo IsNot Nothing AndAlso cmbInfo.IsEmpty Then

            Dim cmb = If(cmbAccount Is cmbDebtorAccountTarget, cmbAccountTarget, cmbAccountSource)

            If cmb.SelectedIndex <> -1 Then
                Dim accountCategoryName = DirectCast(cmb.Items(cmb.SelectedIndex), OBVEVO.DataUtils.NameIdComboItem).Name
                ' For example, category "Залоговый" with the blank entry sets checkAccount to
                ' False. A category with another name keeps it True.
                checkAccount = Not (accountCategoryName = "Основной" OrElse accountCategoryName = "Задатки" OrElse accountCategoryName = "Залоговый")
            End If

            If checkAccount Then
                ctx.MarkValid(cmbAccount)
            Else
                ctx.MarkError(cmbAccount, "Значение не может быть пустым")
            End If
        Else
            ctx.MarkValid(cmbAccount)
        End If

        Return checkAccount
    End Function

    ''' <summary>
    ''' Selects the entry in the matching list whose account id equals Id. If nothing matches, the
    ''' current selection stays.
    ''' </summary>
    Private Sub SelectAccountById(ByVal cmb As ComboBox, ByVal Id As Guid)
        Dim mItem = If(cmb Is cmbDebtorAccountTarget, _claimItemsA, _claimItemsB).FirstOrDefault(Function(item) item.DebtorAccount IsNot Nothing AndAlso item.DebtorAccount.deptor_account_id = Id)
        If mItem IsNot Nothing Then
            cmb.SelectedItem = mItem
        End If
    End Sub
    ''' <summary>
    ''' Selects the first category whose display name matches the type: "Основной" for Main,
    ''' "Задатки" for Earnest, "Залоговый" for Pledge. Undefined or an unmatched type leaves the
    ''' selection unchanged.
    ''' </summary>
    Private Sub SelectAccountByType(ByVal cmb As ComboBox, ByVal type As OBVEVO.Data.DBCommon.AccountTypeEnum)
        For i As Integer = 0 To cmb.Items.Count - 1
            Dim curItem As OBVEVO.DataUtils.NameIdComboItem = DirectCast(cmb.Items(i), OBVEVO.DataUtils.NameIdComboItem)
            If curItem.Name.Equals("Основной") AndAlso type = OBVEVO.Data.DBCommon.AccountTypeEnum.Main Then
                cmb.SelectedIndex = i
                Exit For
            ElseIf curItem.Name.Equals("Задатки") AndAlso type = OBVEVO.Data.DBCommon.AccountTypeEnum.Earnest Then
                cmb.SelectedIndex = i
                Exit For
            ElseIf curItem.Name.Equals("Залоговый") AndAlso type = OBVEVO.Data.DBCommon.AccountTypeEnum.Pledge Then
                cmb.SelectedIndex = i
                Exit For
            End If
        Next
    End Sub


#Region "AutoDocumentBase"
    ''' <summary>
    ''' Checking the box caches the user's own text and shows the generated basis read-only.
    ''' Unchecking makes the field editable again and puts the cached text back.
    ''' </summary>
    Private Sub OnAutoBasingChanged(sender As Object, e As EventArgs) Handles cbAutoBasing.CheckedChanged
        If cbAutoBasing.Checked Then
            tbPaymentBasing.ReadOnly = True

            'явно добавлено условие запрета сохранения значения шаблона в кэш
            If tbPaymentBasing.Text <> "Тип_документа № Номер_документа Вид_расхода/Источник_поступления (Примечание)" AndAlso tbPaymentBasing.Text <> _autoPaymentBasing Then
                _customPaymentBasing = tbPaymentBasing.Text ' Запоминаем содержимое поля
            End If
            tbPaymentBasing.Text = _autoPaymentBasing
        Else
            tbPaymentBasing.ReadOnly = False
            tbPaymentBasing.Text = _customPaymentBasing ' Выводим закешированное
        End If
        tbPaymentBasing.Focus()
    End Sub

#End Region

    ''' <summary>
    ''' Runs only when the dialog closes with Cancel and the attachments have unsaved changes.
    ''' Answering No to the prompt keeps the window open.
    ''' </summary>
    Private Overloads Sub OnFormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If Me.DialogResult <> DialogResult.OK Then
            If Me.DialogResult = DialogResult.Cancel Then
                If Me._attachedFiles IsNot Nothing AndAlso Me._attachedFiles.HaveChanges Then
                    If Alert.YesNo(Me, "Изменения на вкладке ""Приложенные файлы"" будут утеряны, продолжить?") Then
                        ' CancelChanges rolls back attachment changes and returns the names of
                        ' files it could not delete. Each name is listed on its own line, prefixed
                        ' with a dash and a non-breaking space.
                        Dim fileCancelDeletion As List(Of String) = Me._attachedFiles.CancelChanges()
                        If fileCancelDeletion.Count > 0 Then
                            Dim sbFileName As New System.Text.StringBuilder
                            For Each fileName As String In fileCancelDeletion
                                sbFileName.AppendFormat("{0}-{1}{2}", vbCrLf, ChrW(&HA0), fileName)
                            Next
                            ' Answering No here rebuilds the list from what is now stored and
                            ' cancels the close. Answering Yes closes and leaves those files in
                            ' place.
                            If Not Alert.YesNo(Me, $"Не удалось удалить файл с именем: {sbFileName.ToString}{vbCrLf}Возможно файл открыт или используется в другом приложении.{vbCrLf}{vbCrLf}Оставить и закрыть окно?") Then
                                Me.BindAttachedFiles()
                                ' Отменяем закрытие окна
                                e.Cancel = True
                            End If
                        End If
                    Else
                        ' Отменяем закрытие окна
                        e.Cancel = True
                    End If
                End If
            End If
        End If
    End Sub
#Region "Collateral property"

    ''' <summary>
    ''' The selection link is usable only while the box is checked. Claim rows of the
    ''' MortgagedProperty kind are recalculated on every toggle.
    ''' </summary>
    Private Sub OnMortgagedPropertyChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbMortgagedProperty.CheckedChanged
        linkMortgagedProperty.Enabled = cbMortgagedProperty.Checked
        UpdateClaimRows(AccountKind.MortgagedProperty)
    End Sub

    ''' <summary>
    ''' A Nothing result from the selection form keeps the previous selection, sends no statistic
    ''' and leaves the link text unchanged.
    ''' </summary>
    Private Sub OnSelectCollateralClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles linkMortgagedProperty.LinkClicked
        'openFormSelectionMortgagem
        Dim rslt As List(Of SelectionInfo) = DirectCast(SelectionCollateralPropertyController.OpenFormSelectionCollateralProperty(GetSelectionList, Me), List(Of SelectionInfo))
        If rslt IsNot Nothing Then
            _selectionList = rslt
            DMStatisticSender.Instance.SendStatisticByManprocId(OBVEVO.Data.DB.g_Connection, _manProcId, DMStatisticSections.FormSelectionCollateralPropertySaveClick)
            linkMortgagedProperty.Text = SelectionCollateralPropertyController.GetLinkTextBySelected(GetSelectionList)
        End If
    End Sub

    ''' <summary>
    ''' A left click shows the control's designer tooltip 10 pixels below and to the right of the
    ''' cursor for 10 seconds. Hiding it first restarts the display if it is already open.
    ''' </summary>
    Private Sub OnHelpTooltipClick(sender As Object, e As MouseEventArgs) Handles pbMortgagedProperty.MouseClick, pbConfirmedHelp.MouseClick
        If e.Button = MouseButtons.Left Then
            Dim oControl As Control = TryCast(sender, Control)
            If oControl IsNot Nothing Then
                Dim tipText As String = ttHelp.GetToolTip(oControl)
                If Not String.IsNullOrEmpty(tipText) Then
                    Me.ttHelp.Hide(Me)
                    Me.ttHelp.Show(tipText, oControl, e.X + 10, e.Y + 10, 10000)
                End If
            End If
        End If
    End Sub

    Private Sub OnTooltipLeave(sender As Object, e As EventArgs) Handles pbMortgagedProperty.MouseLeave, pbConfirmedHelp.MouseLeave
        Me.ttHelp.Hide(Me)
    End Sub

    Private Sub OnRefreshRequested(sender As Object, e As EventArgs) Handles cbReportShown.CheckedChanged
        Me.UpdateShowInReport()
    End Sub
#End Region

    ''' <summary>
    ''' Holds the dialog's field-option flags and its transaction type. Flags are combined bitwise,
    ''' so adding one that is already set, or removing one that is not set, leaves the value
    ''' unchanged.
    ''' </summary>
    Public Class FormOptions
#Region "EFRSB"
        Private _formSettingFlags As FieldOptions
        Private _formTransactionType As TransactionFlags

        Public Property FormSettingFlags() As FieldOptions
            Get
                Return _formSettingFlags
            End Get
            Set(ByVal Value As FieldOptions)
                _formSettingFlags = Value
            End Set
        End Property

        Public Property FormTransactionType() As TransactionFlags
            Get
                Return _formTransactionType
            End Get
            Set(ByVal Value As TransactionFlags)
                _formTransactionType = Value
            End Set
        End Property

        ''' <summary>
        ''' True only when no field option flag is set.
        ''' </summary>
        Public ReadOnly Property IsEmptySettingFlags() As Boolean
            Get
                Return FormSettingFlags = FieldOptions.None
            End Get
        End Property

        Public Sub AddSettingFlag(ByVal flag As FieldOptions)
            FormSettingFlags = (FormSettingFlags Or flag)
        End Sub
        Public Sub RemoveSettingFlag(ByVal flag As FieldOptions)
            ' Clears just the given bits. For example, a value with two flags set, minus one of
            ' them, keeps the other.
            FormSettingFlags = (FormSettingFlags And (Not flag))
        End Sub
#End Region
    End Class
    ''' <summary>
    ''' Wraps one debtor account row for the account combos. A Nothing row with IsEmpty set is the
    ''' blank entry, and a Nothing row without it is the "create" entry.
    ''' </summary>
    Private Class AccountItem2
#Region " Fields "
        Private _isEmpty As Boolean

        Private _debtorAccount As DeptorAccountDS.DeptorAccountRow
#End Region
#Region " Plain Properties (Public) "
        Public Property IsEmpty As Boolean
            Get
                Return _isEmpty
            End Get
            Set(value As Boolean)
                _isEmpty = value
            End Set
        End Property
        Public Property DebtorAccount As DeptorAccountDS.DeptorAccountRow
            Get
                Return _debtorAccount
            End Get
            Set(value As DeptorAccountDS.DeptorAccountRow)
                _debtorAccount = value
            End Set
        End Property
        ''' <summary>The account's id; Guid.Empty for the empty item.</summary>
        Public ReadOnly Property Item2 As Guid
            Get
                Return If(_debtorAccount Is Nothing, Guid.Empty, _debtorAccount.deptor_account_id)
            End Get
        End Property
#End Region

#Region " Constructors "
        ''' <summary>
        ''' A row without a bank name gets one from its contact, and the shared row itself is
        ''' changed. The first contact row returned for account_contact_id is used.
        ''' </summary>
        Sub New(IDebtorAccountRow As DeptorAccountDS.DeptorAccountRow, Optional emptyItem As Boolean = False)
            Me.DebtorAccount = IDebtorAccountRow
            Me.IsEmpty = emptyItem
            If Me.DebtorAccount IsNot Nothing AndAlso (Me.DebtorAccount.Isbank_fullnameNull() OrElse String.IsNullOrEmpty(Me.DebtorAccount.bank_fullname)) Then
                Dim resultContact As ContactDS.ContactRow = ContactBO.GetById(Me.DebtorAccount.account_contact_id).Contact.Item(0)
                Me.DebtorAccount.bank_fullname = resultContact.ContactFullName
            End If
        End Sub
#End Region
#Region "Overrides Function"

        ''' <summary>
        ''' The blank entry shows no text and the create entry shows "Создать...". A real account
        ''' shows "bank - account", with a closed note taking precedence over a blocked note.
        ''' </summary>
        Public Overrides Function ToString() As String
            If Me.DebtorAccount Is Nothing Then
                If Me.IsEmpty Then
                    Return String.Format("", New Object() {})
                Else
                    Return String.Format("Создать...", New Object() {})
                End If
            Else
                Dim dispformat As String = String.Empty
                If Me.DebtorAccount.is_close Then
                    dispformat = "{0} - {1} (счёт закрыт)"
                ElseIf Me.DebtorAccount.is_blocked Then
                    dispformat = "{0} - {1} (счёт заблокирован)"
                Else
                    dispformat = "{0} - {1}"
                End If
                Return String.Format(dispformat, New Object() {Me.DebtorAccount.bank_fullname, Me.DebtorAccount.account})
            End If
        End Function

#End Region
    End Class
End Class
End Namespace
