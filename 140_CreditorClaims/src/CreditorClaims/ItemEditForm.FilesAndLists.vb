' Handles the attached-file list, the debtor account list and the owner-drawn combo boxes of the
' item edit form. Files are loaded from a photo folder chosen by EstateId and CollateralId;
' toolbar buttons, keys and double-click lead to add, delete and open, and each change rebinds the
' list from the shared _attachedFiles. Selection changes drive UpdatePreview, which keeps one of
' newPreview or previewHandlerHost on TabPage1, and ResetPreviewHost applies pending file changes
' and builds a fresh preview host. ReloadAccounts fills lstAccount from DeptorAccountData plus a
' final create entry, which OnAccountSelected turns into a new-account dialog. BuildAccountItem
' then turns the chosen type and account into an AccountItem.
Imports OBVEVO.Data.BO
Imports OBVEVO.Data.CS
Imports OBVEVO.Data
Imports OBVEVO.Domain
Imports OBVEVO.Common

Imports System.ComponentModel

Imports OBVEVO.Common.Menu

Imports OBVEVO.Domain.PersonalProperty.PropertyItemsSerialization

Imports System.Data.SqlTypes
Imports GARTARO.Data.CS.Model
Imports GARTARO.Data.DTO
Imports GARTARO.Domain.Extensions
Imports AMA.EnforcementProceedings
Imports OBVEVO.UIBase.DI
Namespace CreditorClaims

    Partial Public Class ItemEditForm
        Inherits Form

#Region "Variables"
#End Region

        Private Sub OnCheckboxChanged(ByVal sender As Object, ByVal e As EventArgs)
            ' The five flags are read together because ItemListBO maps the whole combination to a
            ' single bidding stage, not one flag at a time.
            Dim cbExclude As Boolean = Me.cbExclude.Checked
            Dim cbItemSold As Boolean = Me.cbItemSold.Checked
            Dim cbIsAvailable As Boolean = Me.cbIsAvailable.Checked
            Dim cbAtBalance As Boolean = Me.cbAtBalance.Checked
            Dim cbIsWriteOff As Boolean = Me.cbIsWriteOff.Checked
            Dim biddingStage As GARTARO.Domain.BiddingItemStages = CType(ItemListBO.GetBiddingStageByItemState(cbExclude,
                                                                                                cbItemSold,
                                                                                                cbIsAvailable,
                                                                                                cbAtBalance,
                                                                                                cbIsWriteOff), GARTARO.Domain.BiddingItemStages)

            ' The page data goes through a round trip: it is saved into a fresh object, only
            ' Стадия is overwritten with the stage name, and it is loaded back. The other fields
            ' on biddingPreparationPage keep their values and the page shows the new stage.
            Dim bpp As gartaro.datamart.Данные_вкладки_экспозиция_объекта_КМ = New gartaro.datamart.Данные_вкладки_экспозиция_объекта_КМ
            biddingPreparationPage.DataSave(bpp)
            bpp.Стадия = GARTARO.Domain.BiddingItemStagesExtensions.GetNameByValue(biddingStage)
            biddingPreparationPage.DataLoad(bpp)
        End Sub

        ''' <summary>
        ''' Builds the AccountItem from the current form state. Index 1 of comboType6Types means a
        ''' bank account taken from the selected ClaimRecord; any other index produces a cash entry.
        ''' </summary>
        Private Function BuildAccountItem() As AccountItem
            Dim account As AccountItem = New AccountItem
            ' If the currency box is empty the currency defaults to the capitalised word;
            ' otherwise only its first letter is upper-cased, so "euro" becomes "Euro".
            Dim currency As String = "Рубль"
            If Not String.IsNullOrEmpty(comboValuta.Text) Then
                currency = comboValuta.Text.Substring(0, 1).ToUpper & comboValuta.Text.Substring(1, comboValuta.Text.Length - 1)
            End If
            If comboType6Types.SelectedIndex = 1 Then
                ' The debtor row may be Nothing. In that case name, number and report string stay
                ' unset, but the subgroup and the common fields below are still filled.
                Dim a As DeptorAccountDS.DeptorAccountRow = CType(lstAccount.SelectedItem, ClaimRecord).DebtorAccount
                If Not a Is Nothing Then
                    account.Name = a.bank_fullname
                    account.AccountNumber = a.account
                    account.ReportString = "Счет " + account.AccountNumber + ", " + account.Name
                    ' The open date and the account form are nullable columns and are copied only
                    ' when present, so reading a null column never happens here.
                    If Not a.Isopen_dateNull Then
                        account.DateOpening = a.open_date.ToShortDateString
                    End If
                    If Not a.Isaccount_formNull Then
                        account.ItemType = a.account_form
                    End If
                End If
                account.AccountItemSubGroup = 0
            Else
                ' Cash has no real account: the number "-1" and subgroup 1 mark it, while bank
                ' accounts get subgroup 0.
                account.Name = "Наличные денежные средства"
                account.AccountNumber = "-1"
                account.ReportString = "Наличные денежные средства"
                account.AccountItemSubGroup = 1
            End If
            account.OwnershipType = "0"
            account.Description = txtComment.Text
            account.CurrencyName = currency
            ' The balance is passed on as the raw text of txtSum; no parsing happens here.
            account.Balance = txtSum.Text
            account.IsExcluded = cbExclude.Checked
            Return account
        End Function

        Private Sub OnFormClosing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
            ' When IsRetained is set, closing the form in any way, including the window's close
            ' button, still reports DialogResult.OK to the caller.
            If IsRetained Then
                Me.DialogResult = DialogResult.OK
            End If
        End Sub

        Private Sub OnTypeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles comboType6Types.SelectedIndexChanged
            ' Types 0 and 2 take no currency or account, so both controls are disabled and the
            ' currency is cleared. Type 1 enables them and starts with the rouble currency.
            Select Case comboType6Types.SelectedIndex
                Case 0, 2
                    ' The name is cleared only while the title is the new-object caption, because
                    ' picking an account earlier may have filled txtName with bank and account
                    ' text.
                    If Me.Text = "Параметры объекта — Новый объект" Then
                        txtName.Text = String.Empty
                    End If
                    comboValuta.Enabled = False
                    comboValuta.Text = String.Empty
                    lstAccount.Enabled = False
                Case 1
                    comboValuta.Enabled = True
                    lstAccount.Enabled = True
                    comboValuta.Text = "рубль"
            End Select
            ' Every type change re-runs ValidateItem, so the OK button always reflects the new
            ' type.
            btnOk.Enabled = ValidateItem()
        End Sub

        Private Sub LoadAttachedFiles()
            ' The folder is the photo path for this estate and collateral. The second constructor
            ' argument is True exactly when CollateralId is Guid.Empty.
            Dim AttachedFilesPath = GARTARO.Data.CS.AttachedFile.AttachedFileHelper.GetCurrentFilesPath(EstateId, CollateralId, GARTARO.Data.CS.AttachedFile.AttachedFilePath.Photo)
            _attachedFiles = New GARTARO.Data.CS.AttachedFile.AttachedFile(AttachedFilesPath, CollateralId = Guid.Empty)
            ' DisplayMember is set before binding, so the list shows each file's Name rather than
            ' the object's ToString.
            lstAttachedFiles.DisplayMember = "Name"


            BindFileList()
        End Sub


        Private Sub BindFileList()
            ' Assigning the DataSource again is how every add or delete refreshes the list;
            ' callers must call this after changing _attachedFiles.
            lstAttachedFiles.DataSource = _attachedFiles.ViewFileName
        End Sub

        Private Sub OnPhotoToolbarClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles tbPhotoBar.ButtonClick
            ' Buttons are told apart only by their position in tbPhotoBar. Reordering them in the
            ' designer changes which action each one runs: 0 add, 1 delete, 2 open, 3 open folder.
            Select Case tbPhotoBar.Buttons.IndexOf(e.Button)
                Case 0
                    AddAttachedFile()
                Case 1
                    DeleteAttachedFile()
                Case 2
                    OpenSelectedFile()
                Case 3
                    _attachedFiles.OpenAttachedFileFolder()
            End Select
        End Sub

        Private Sub AddAttachedFile()
            Dim d As New AttachedFileNameMatcher

            Try
                ' In enterprise mode the user needs the Update operation on _projectGroup,
                ' otherwise a warning is shown and nothing is added. If the check itself throws,
                ' the error is only logged and adding carries on.
                If Common.g_IsEnterprise AndAlso Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Update) Then
                    Alert.Warning(Me, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel())
                    Exit Sub
                End If
            Catch ex As Exception
                _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
            End Try

            ' FileNames holds the names returned by the add dialog. An empty result, such as a
            ' cancelled dialog, leaves the list and the selection untouched.
            d.FileNames = _attachedFiles.AddAttachedFile()
            If d.FileNames.Count > 0 Then
                BindFileList()
                ' After rebinding, the file whose name matches the first added name is selected,
                ' which also fires the preview update.
                lstAttachedFiles.SelectedItem = _attachedFiles.FileList.Find(AddressOf d.MatchesFirstName)
            End If
        End Sub


        Public Sub OpenSelectedFile()
            If Not lstAttachedFiles.SelectedItem Is Nothing Then
                Dim a As GARTARO.Data.CS.AttachedFile.AttachedFileInfo = CType(lstAttachedFiles.SelectedItem, GARTARO.Data.CS.AttachedFile.AttachedFileInfo)
                Try
                    ' The path is the item folder plus the file name. UseShellExecute lets Windows
                    ' open the file in its associated application instead of running it as a
                    ' program.
                    Dim startInfo As New System.Diagnostics.ProcessStartInfo(_attachedFiles.ItemFolder.FullName + "\" + a.Name)
                    startInfo.UseShellExecute = True
                    System.Diagnostics.Process.Start(startInfo)
                Catch ex As Exception
                    ' Any failure, such as a missing file or no associated program, becomes a
                    ' warning naming the file; no exception leaves the method.
                    Alert.Warning(Nothing, "Ошибка при открытии файла: " + a.Name + " " + ex.Message)
                End Try
            End If
        End Sub

        Private Sub DeleteAttachedFile()
            Try
                ' Same enterprise permission rule as adding, but it checks the Delete operation,
                ' and a failure inside the check is logged before deletion goes ahead.
                If Common.g_IsEnterprise AndAlso Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Delete) Then
                    Alert.Warning(Me, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel())
                    Exit Sub
                End If
            Catch ex As Exception
                _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
            End Try

            If Not lstAttachedFiles.SelectedItem Is Nothing Then
                ' Nothing is removed without a yes on the confirmation, which names the selected
                ' file.
                If Alert.YesNo(Me, String.Format("Удалить файл {0} из файлового хранилища?", CType(lstAttachedFiles.SelectedItem, GARTARO.Data.CS.AttachedFile.AttachedFileInfo).Name)) Then
                    _attachedFiles.RemoveAttachedFile(CType(lstAttachedFiles.SelectedItem, GARTARO.Data.CS.AttachedFile.AttachedFileInfo))
                    BindFileList()
                End If
            End If
        End Sub

        Private Sub OnSelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstAttachedFiles.SelectedIndexChanged
            UpdatePreview()
        End Sub

        Private Sub UpdatePreview()
            ' The delete and show buttons are enabled only while a file is selected. This runs
            ' even when preview is off, so the toolbar state stays right.
            If lstAttachedFiles.SelectedItem Is Nothing Then
                tbDelPhoto.Enabled = False
                tbShow.Enabled = False
            Else
                tbDelPhoto.Enabled = True
                tbShow.Enabled = True
            End If

            ' A preview is drawn only when the preview checkbox is on and something is selected.
            If cbPredprosmotr.Checked AndAlso Not lstAttachedFiles.SelectedItem Is Nothing Then
                Dim fileinfo As GARTARO.Data.CS.AttachedFile.AttachedFileInfo = CType(lstAttachedFiles.SelectedItem, GARTARO.Data.CS.AttachedFile.AttachedFileInfo)

                ' Each branch removes one preview control and adds the other, so only one of them
                ' sits on TabPage1 at a time.
                If fileinfo.IsImage Then
                    TabPage1.Controls.Remove(previewHandlerHost)
                    TabPage1.Controls.Add(newPreview)
                    ' The image is read through a FileStream opened in Open mode. A file that
                    ' disappeared after the list was bound throws here.
                    Dim fl As New System.IO.FileStream(fileinfo.Info.FullName, IO.FileMode.Open)
                    newPreview.Image = Image.FromStream(fl)
                    fl.Close()

                ElseIf fileinfo.Info.Extension.ToLower = ".pdf" OrElse fileinfo.Info.Extension.ToLower = ".docx" OrElse fileinfo.Info.Extension.ToLower = ".doc" Then
                    TabPage1.Controls.Remove(newPreview)
                    TabPage1.Controls.Add(previewHandlerHost)
                    previewHandlerHost.Open(fileinfo.Info.FullName)

                Else
                    TabPage1.Controls.Remove(previewHandlerHost)
                    TabPage1.Controls.Add(newPreview)
                    ' Any other file type gets a stock placeholder picture instead of a real
                    ' preview.
                    newPreview.Image = OBVEVO.UIBase.IconList.GetImage("preview.png")

                End If
            End If
        End Sub

        ''' <summary>
        ''' Clears the current preview, disposes the preview host, applies any pending file changes
        ''' and then builds a new host in the same place. The host is disposed before ApplyChanges
        ''' runs.
        ''' </summary>
        Private Sub ResetPreviewHost()
            newPreview.Image = Nothing
            previewHandlerHost.Dispose()

            If _attachedFiles.HaveChanges Then
                ' ApplyChanges returns the names that could not be handled. An empty list means
                ' everything was applied and no message is shown.
                Dim list As List(Of String) = _attachedFiles.ApplyChanges()
                If list.Count > 0 Then

                    Dim sb As System.Text.StringBuilder = New System.Text.StringBuilder()
                    For Each str As String In list
                        ' Each name goes on its own line after a dash and a non-breaking space
                        ' (ChrW(160)). For two failures, "a.jpg" and "b.pdf", the text is CRLF, "-
                        ' a.jpg", CRLF, "- b.pdf".
                        sb.AppendFormat("{0}-{1}{2}", vbCrLf, ChrW(160), str)
                    Next
                    ' Argument {1} is the built list and {0} is the line break, so the list comes
                    ' right after the first sentence and the hint about the file being in use
                    ' follows on a new line.
                    Alert.Info(Me, String.Format("Не удалось удалить файл с именем: {1}{0}Возможно файл открыт или используется в другом приложении.", vbCrLf, sb.ToString))
                End If
            End If

            ' The new host gets the fixed bounds (206, 48, 424 by 342). Both preview controls are
            ' then added back to TabPage1.
            previewHandlerHost = New OBVEVO.Common.CS.UI.DocumentPreview.PreviewHandlerHost()

            previewHandlerHost.Location = New System.Drawing.Point(206, 48)
            previewHandlerHost.Name = "previewHandlerHost"
            previewHandlerHost.Size = New System.Drawing.Size(424, 342)
            previewHandlerHost.TabIndex = 1
            TabPage1.Controls.Add(newPreview)
            TabPage1.Controls.Add(previewHandlerHost)

        End Sub

        Private Sub OnPreviewVisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbPredprosmotr.Click
            ' Turning preview on redraws it for the current selection. Turning it off removes both
            ' preview controls, and UpdatePreview adds the right one back later.
            If cbPredprosmotr.Checked Then
                UpdatePreview()
            Else
                TabPage1.Controls.Remove(newPreview)
                TabPage1.Controls.Remove(previewHandlerHost)
            End If
        End Sub

        Private Sub OnOpenFileClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstAttachedFiles.DoubleClick
            OpenSelectedFile()
        End Sub

        ''' <summary>
        ''' Although named KeyDown, this handles KeyUp. Up and Down refresh the preview after the
        ''' selection has moved, Insert adds a file and Delete removes one, the same as the toolbar.
        ''' </summary>
        Private Sub OnFileListKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lstAttachedFiles.KeyUp
            Select Case e.KeyCode
                Case Keys.Up, Keys.Down
                    UpdatePreview()
                Case Keys.Insert
                    AddAttachedFile()
                Case Keys.Delete
                    DeleteAttachedFile()
            End Select
        End Sub

#Region " Account "

        ' Выбор расчетного счета
        Private Sub OnAccountSelected(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstAccount.SelectedValueChanged
            ' The create entry that ReloadAccounts adds at the end of the list opens the debtor
            ' account dialog. Any other entry just fills the item name.
            If Not lstAccount.SelectedItem Is Nothing Then
                If CType(lstAccount.SelectedItem, ClaimRecord).IsCreate Then

                    Dim account_bridge As DebtorAccountBridge = New DebtorAccountBridge
                    Dim fa As New GARTARO.Data.CS.Debtor.Forms.FormDebtorAccount(LicenseManager2.CurrentLicense.license_id, WorkspaceState.MaxSupportDate, account_bridge, DeptorAccountData, AMAState.ManProcId, DeptorId, WorkspaceState.CurrentUser.Id, False, False, False)
                    If fa.ShowDialog = DialogResult.OK Then
                        Dim newid As GARTARO.Domain.Debtor.BankAccount.DebtorBankAccount = fa.DebtorBankAccount
                        Dim _account As DeptorAccountDS.DeptorAccountRow
                        ' The new row is found by comparing deptor_account_id as text with the
                        ' dialog's DebtorBankAccountId; if no row matches, _account is Nothing.
                        _account = DeptorAccountData.DeptorAccount.FirstOrDefault(Function(x) x.deptor_account_id.ToString().Equals(newid.DebtorBankAccountId))

                        ' If there is search text, only the search box is cleared here.
                        ' ReloadAccounts is called directly only when the box is already empty.
                        If Not tbAccountSearch Is Nothing AndAlso Not String.IsNullOrEmpty(tbAccountSearch.Text) Then
                            tbAccountSearch.Text = String.Empty
                        Else

                            ReloadAccounts("")
                        End If
                        ' The match uses Is, so the ClaimRecord is found only if it wraps this
                        ' same row object from DeptorAccountData.
                        lstAccount.SelectedItem = _accountItems.FirstOrDefault(Function(x) x.DebtorAccount Is _account)
                    Else
                        ' On cancel, the first entry is selected so the create entry does not stay
                        ' selected. With only the create entry in the list (count 1), the
                        ' selection is left as it is.
                        If lstAccount.Items.Count > 1 Then
                            lstAccount.SelectedIndex = 0
                        End If
                    End If
                Else
                    Dim _account As DeptorAccountDS.DeptorAccountRow
                    _account = CType(lstAccount.SelectedItem, ClaimRecord).DebtorAccount
                    ' The item name becomes the bank name, "р/с" and the account number; bank
                    ' "Alpha" with account "40702" gives "Alpha р/с 40702".
                    txtName.Text = String.Format("{0} р/с {1}", _account.bank_fullname, _account.account)
                End If
            End If
        End Sub

        ' Заполняем список счетов по поиску или без него 
        Private Sub ReloadAccounts(Optional ByVal searchText As String = "")
            ' The whole list is rebuilt from DeptorAccountData each time, sorted by account
            ' number. The third ClaimRecord argument is true for rows with account_type 1.
            _accountItems.Clear()
            Dim masSym() As String = {"""", "(", ")"}

            For Each a As DeptorAccountDS.DeptorAccountRow In DeptorAccountData.DeptorAccount.OrderBy(Function(x) x.account)
                _accountItems.Add(New ClaimRecord(a, False, (a.account_type = 1)))
            Next
            ' The create entry has no row and is always added last, so index 0 is a real account
            ' whenever there is one.
            _accountItems.Add(New ClaimRecord(Nothing, True, False))

            lstAccount.Items.Clear()

            ' The null-conditional call keeps a Nothing search text as Nothing, and that case then
            ' lists every account.
            searchText = searchText?.ToLower()

            For Each a As ClaimRecord In _accountItems
                ' The create entry always passes the filter. Other entries pass if their ToString
                ' contains the search text, ignoring case, so "sber" matches "SBERBANK".
                If a.IsCreate OrElse String.IsNullOrEmpty(searchText) Then
                    lstAccount.Items.Add(a)
                ElseIf a.ToString.ToLower().Contains(searchText) Then
                    lstAccount.Items.Add(a)
                End If
            Next

            ' A new item gets the first account selected only when at least one account passed the
            ' filter. The create entry alone is never picked, so the dialog does not open by
            ' itself.
            If IsNewItem AndAlso lstAccount.Items.Count > 1 Then
                lstAccount.SelectedIndex = 0
            End If
        End Sub

        Private Sub DrawAccountItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles lstAccount.DrawItem
            e.DrawBackground()

            Dim myFont As Font = e.Font
            Dim viewString As String = Nothing

            ' Index is -1 when there is nothing to draw, and then only the background and the
            ' focus frame are painted.
            If e.Index >= 0 Then
                If (e.State And DrawItemState.Selected) = DrawItemState.Selected Then
                    myFont = New System.Drawing.Font(e.Font, FontStyle.Bold)
                End If

                ' The create entry is drawn blue and underlined, like a link. Entries marked
                ' IsMain are drawn bold and black, and the rest in the normal fore colour.
                If CType(lstAccount.Items(e.Index), ClaimRecord).IsCreate Then
                    e.Graphics.DrawString(lstAccount.Items(e.Index).ToString(), New Font(myFont, myFont.Style Or FontStyle.Underline), Brushes.Blue, e.Bounds)
                ElseIf CType(lstAccount.Items(e.Index), ClaimRecord).IsMain Then
                    e.Graphics.DrawString(lstAccount.Items(e.Index).ToString(), New Font(myFont, myFont.Style Or FontStyle.Bold), Brushes.Black, e.Bounds)
                Else
                    Dim g As Graphics = lstAccount.CreateGraphics()
                    ' Text wider than the item is shortened until it fits. Each pass drops four
                    ' characters and adds "...", so it loses one real character per loop: a
                    ' 20-character text becomes 16 plus "...", then 15 plus "...", and so on.
                    If g.MeasureString(lstAccount.Items(e.Index).ToString(), myFont).Width > e.Bounds.Width Then
                        viewString = lstAccount.Items(e.Index).ToString()
                        Do While g.MeasureString(viewString, myFont).Width > e.Bounds.Width
                            viewString = Mid(viewString, 1, viewString.Length - 4) + "..."
                        Loop
                        e.Graphics.DrawString(viewString, myFont, New SolidBrush(e.ForeColor), e.Bounds)
                    Else
                        e.Graphics.DrawString(lstAccount.Items(e.Index).ToString(), myFont, New SolidBrush(e.ForeColor), e.Bounds)
                    End If
                    g.Dispose()
                End If
            End If

            e.DrawFocusRectangle()
        End Sub

#Region " Ограничение прав использования объекта недвижимости "
        Private Sub DrawRestrictionItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles comboRestrictionRight.DrawItem
            ' Index -1 means there is no item to draw, so nothing is painted.
            If e.Index > -1 Then
                Dim itemText As String = comboRestrictionRight.Items(e.Index).ToString()

                ' The focused item gets the InactiveCaption fill and the others the normal window
                ' colour; the text is always black.
                If (e.State And DrawItemState.Focus) = DrawItemState.Focus Then
                    ' If hot-tracked.
                    e.Graphics.FillRectangle(SystemBrushes.InactiveCaption, e.Bounds)
                Else
                    e.Graphics.FillRectangle(SystemBrushes.Window, e.Bounds)
                End If

                ' Если возможно -- комбо 1:1, иначе:
                Using itemFont As New Font(comboRestrictionRight.Font, FontStyle.Regular)
                ' The drawing rectangle grows by one ItemHeight for each 70 characters, up to six
                ' rows. A 150-character text gets three rows, and anything over 350 gets six.
                If itemText.Length <= 70 Then
                    e.Graphics.DrawString(itemText, itemFont, Brushes.Black, New Rectangle(e.Bounds.Left, e.Bounds.Top, e.Bounds.Width, comboRestrictionRight.ItemHeight))

                ElseIf itemText.Length > 70 And itemText.Length <= 140 Then
                    e.Graphics.DrawString(itemText, itemFont, Brushes.Black, New Rectangle(e.Bounds.Left, e.Bounds.Top, e.Bounds.Width, comboRestrictionRight.ItemHeight * 2))

                ElseIf itemText.Length > 140 And itemText.Length <= 210 Then
                    e.Graphics.DrawString(itemText, itemFont, Brushes.Black, New Rectangle(e.Bounds.Left, e.Bounds.Top, e.Bounds.Width, comboRestrictionRight.ItemHeight * 3))

                ElseIf itemText.Length > 210 And itemText.Length <= 280 Then
                    e.Graphics.DrawString(itemText, itemFont, Brushes.Black, New Rectangle(e.Bounds.Left, e.Bounds.Top, e.Bounds.Width, comboRestrictionRight.ItemHeight * 4))

                ElseIf itemText.Length > 280 And itemText.Length <= 350 Then
                    e.Graphics.DrawString(itemText, itemFont, Brushes.Black, New Rectangle(e.Bounds.Left, e.Bounds.Top, e.Bounds.Width, comboRestrictionRight.ItemHeight * 5))

                Else
                    e.Graphics.DrawString(itemText, itemFont, Brushes.Black, New Rectangle(e.Bounds.Left, e.Bounds.Top, e.Bounds.Width, comboRestrictionRight.ItemHeight * 6))
                End If
                End Using
            End If
        End Sub

        Private Sub MeasureRestrictionItem(ByVal sender As Object, ByVal e As System.Windows.Forms.MeasureItemEventArgs) Handles comboRestrictionRight.MeasureItem
            ' These thresholds must match DrawRestrictionItem exactly, or the measured height and
            ' the drawn rectangle would differ. MeasureItem fires only when the combo is
            ' owner-drawn with variable item height.
            Dim itemText As String = comboRestrictionRight.Items(e.Index).ToString()

            ' Если возможно -- комбо 1:1, иначе:
            If itemText.Length <= 70 Then
                e.ItemHeight = comboRestrictionRight.ItemHeight

            ElseIf itemText.Length > 70 And itemText.Length <= 140 Then
                e.ItemHeight = comboRestrictionRight.ItemHeight * 2

            ElseIf itemText.Length > 140 And itemText.Length <= 210 Then
                e.ItemHeight = comboRestrictionRight.ItemHeight * 3

            ElseIf itemText.Length > 210 And itemText.Length <= 280 Then
                e.ItemHeight = comboRestrictionRight.ItemHeight * 4

            ElseIf itemText.Length > 280 And itemText.Length <= 350 Then
                e.ItemHeight = comboRestrictionRight.ItemHeight * 5

            Else
                e.ItemHeight = comboRestrictionRight.ItemHeight * 6
            End If
        End Sub
#End Region

#Region " Назначение объекта недвижимости "
        Private Sub DrawAppointmentItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles comboAppointmentObject.DrawItem
            ' Same drawing scheme as the restriction combo, but capped at four rows: more than 210
            ' characters always gets four times ItemHeight.
            If e.Index > -1 Then
                Dim itemText As String = comboAppointmentObject.Items(e.Index).ToString()

                If (e.State And DrawItemState.Focus) = DrawItemState.Focus Then
                    ' If hot-tracked.
                    e.Graphics.FillRectangle(SystemBrushes.InactiveCaption, e.Bounds)
                Else
                    e.Graphics.FillRectangle(SystemBrushes.Window, e.Bounds)
                End If

                ' Если возможно -- комбо 1:1, иначе:
                Using itemFont As New Font(comboAppointmentObject.Font, FontStyle.Regular)
                If itemText.Length <= 70 Then
                    e.Graphics.DrawString(itemText, itemFont, Brushes.Black, New Rectangle(e.Bounds.Left, e.Bounds.Top, e.Bounds.Width, comboAppointmentObject.ItemHeight))

                ElseIf itemText.Length > 70 And itemText.Length <= 140 Then
                    e.Graphics.DrawString(itemText, itemFont, Brushes.Black, New Rectangle(e.Bounds.Left, e.Bounds.Top, e.Bounds.Width, comboAppointmentObject.ItemHeight * 2))

                ElseIf itemText.Length > 140 And itemText.Length <= 210 Then
                    e.Graphics.DrawString(itemText, itemFont, Brushes.Black, New Rectangle(e.Bounds.Left, e.Bounds.Top, e.Bounds.Width, comboAppointmentObject.ItemHeight * 3))

                Else
                    e.Graphics.DrawString(itemText, itemFont, Brushes.Black, New Rectangle(e.Bounds.Left, e.Bounds.Top, e.Bounds.Width, comboAppointmentObject.ItemHeight * 4))
                End If
                End Using
            End If
        End Sub

        Private Sub MeasureAppointmentItem(ByVal sender As Object, ByVal e As System.Windows.Forms.MeasureItemEventArgs) Handles comboAppointmentObject.MeasureItem
            ' Must stay in step with DrawAppointmentItem. For example, a 100-character text
            ' measures two rows there and here, and a 500-character one measures four.
            Dim itemText As String = comboAppointmentObject.Items(e.Index).ToString()
            ' Если возможно -- комбо 1:1, иначе:
            If itemText.Length <= 70 Then
                e.ItemHeight = comboAppointmentObject.ItemHeight

            ElseIf itemText.Length > 70 And itemText.Length <= 140 Then
                e.ItemHeight = comboAppointmentObject.ItemHeight * 2

            ElseIf itemText.Length > 140 And itemText.Length <= 210 Then
                e.ItemHeight = comboAppointmentObject.ItemHeight * 3

            Else
                e.ItemHeight = comboAppointmentObject.ItemHeight * 4
            End If
        End Sub
#End Region

#End Region

    End Class
End Namespace
