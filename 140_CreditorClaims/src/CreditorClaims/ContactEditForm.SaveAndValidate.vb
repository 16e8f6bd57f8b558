' Keeps a contact edit dialog consistent with the selected contact type, validates its fields,
' checks for duplicate contacts and saves the record. OnContactTypeChanged shows or hides the
' name, code, BIK, bank and director fields. RefreshFormState handles most field edits: it mirrors
' the main address when chbCopy is ticked, sets passport length limits and the OGRN/KPP captions,
' and reruns ValidateForm to enable btnOk and btnExtractFromEGRUL. Clicking OK runs SaveContact,
' which calls ValidateDuplicates first, then checks permissions in enterprise mode, creates or
' updates the contact, writes a log entry and can link the contact to the current debtor. Every
' step reads the shared form state: ContactData, IsNew, IsExistingContact, ContactId and DebtorId.
Imports System.Text
Imports GARTARO.Common.CS
Imports GARTARO.Data.CS.UserPermission
Imports GARTARO.Domain
Imports GARTARO.UserPermission
Imports OBVEVO.Common
Imports OBVEVO.Common.Validation
Imports OBVEVO.Data
Imports OBVEVO.Data.BO

Namespace CreditorClaims
	Partial Public Class ContactEditForm
		Inherits Form

		#Region "private"

		#End Region

		''' <summary>
		''' Проверка заполненности полей и их корректности в зависимости от выбранного типа контрагента
		''' </summary>
		''' <returns></returns>
		Private Function ValidateForm() As Boolean
			' Each check below records its result in this context, and Validated returns the
			' combined result at the end. No call is skipped when an earlier one fails, so every
			' control gets its own mark.
			Dim validation As New ValidationContext(tipValidation)

			Dim ct As ContactType2 = DirectCast(Me.cmbTypes.SelectedItem, ContactType2)
			' With no type selected the form counts as invalid before any control is marked, so OK
			' stays disabled.
			If ct Is Nothing Then Return False

			' The branches are tested in this order and only the first matching flag applies. A
			' type that has both IsPerson and UsesFirstName is validated only as a person.
			' OnContactTypeChanged uses the same order, so the fields that are validated match the
			' fields that are visible.
			If ct.IsPerson Then
				validation.ValidateRequired(tbLastName, -1, False)
				validation.ValidateRequired(tbFirstName, -1, False)
				validation.MarkValid(tbMiddleName)
			ElseIf ct.AllowsAccreditation Then
				validation.ValidateRequired(txtFullName, -1, False)
				validation.MarkValid(tbShortName)
			ElseIf ct.ShowBankFields OrElse ct.ShowAccountFields OrElse ct.ShowRegistrationFields OrElse ct.HasCustomFields OrElse ct.IsSpecial Then
				validation.ValidateRequired(txtFullName, -1, False)
				validation.MarkValid(tbShortName)
			ElseIf ct.UsesNameParts Then
				validation.ValidateRequired(txtFullName, -1, False)
				validation.MarkValid(tbShortName)
				validation.ValidateRequired(txtBIK, -1, False)
				' Exactly nine digits: "123456789" passes, while "12345678" or "12345678a" fail.
				validation.ValidateRegEx(txtBIK, "^\d{9}$", "Некорректный БИК")
				' Under UsesNameParts, txtKod holds a 20-digit account, and OnContactTypeChanged
				' labels it "Кор. счет". Under UsesFirstName the same box holds a 4–5 digit code.
				validation.ValidateRegEx(txtKod, "^\d{20}$", "Некорректный Корреспондентский счет")
			ElseIf ct.UsesFirstName Then
				validation.ValidateRequired(txtFullName, -1, False)
				validation.MarkValid(tbShortName)
				' "1234" and "12345" pass, but "123" and "123456" fail. SyncKodFromInn fills this
				' box with the first four INN characters.
				validation.ValidateRegEx(txtKod, "^\d{4,5}$", "Некорректный Код")
			End If

			validation.ValidatePostIndex(tbPostIndex)

			' While chbCopy is ticked, the second index only mirrors the first, so it is not
			' checked separately. It gets the same control colour that OnCopyAddressToggled gives
			' it.
			If Not chbCopy.Checked Then
				validation.ValidatePostIndex(tbPostIndex2)
			Else
				tbPostIndex2.BackColor = SystemColors.Control
			End If

			validation.ValidateINN(txtINN)

			validation.ValidateOGRN(txtOgrn)

			' Both passport boxes start out valid, so they never block the form for other
			' categories or when both are empty. The strict checks run only for the passport
			' category, and only once either box has text.
			validation.MarkValid(txtPassportSeries)
			validation.MarkValid(txtPassportNumber)
			' The TypeOf guard prevents an invalid cast when SelectedValue holds anything other
			' than a Guid, such as Nothing.
			If TypeOf cbPassport.SelectedValue Is Guid Then
				If CType(cbPassport.SelectedValue, Guid) = AccountCategoryBO.PassportID Then
					If (txtPassportNumber.Text.Length > 0 OrElse txtPassportSeries.Text.Length > 0) Then
						validation.ValidateRequired(txtPassportSeries, -1, False)
						validation.ValidateRequired(txtPassportNumber, -1, False)
						validation.ValidatePassportSeries(txtPassportSeries)
						validation.ValidatePassportNumber(txtPassportNumber)
					End If
				End If
			End If

			' Bank boxes are checked only while the structured bank panel is enabled. Otherwise
			' all four are forced valid, so their contents cannot block saving.
			If Me.tlpBankStructured.Enabled Then
				validation.ValidateRegEx(tbBankBIK, "^\d{9}$", "Некорректный БИК")
				validation.ValidateRegEx(tbBankKorrschet, "^\d{20}$", "Некорректный счет")
				validation.ValidateRegEx(tbBankSchet, "^\d{20}$", "Некорректный счет")
				If ct.IsPerson Then
					validation.ValidateLicschet(tbBankLicschet)
				End If
				' For a person, a 20-digit value typed into both tbBankSchet and tbBankLicschet
				' makes this True. An empty tbBankSchet, or any non-person type, always gives
				' False.
				Dim accountsOverlap As Boolean = (tbBankSchet.Text.Length > 0) AndAlso (tbBankSchet.Text = tbBankLicschet.Text) AndAlso ct.IsPerson
				' The overlap is reported on both boxes, so the user sees the conflict wherever
				' they look.
				validation.ValidateIf(tbBankSchet, accountsOverlap, "Расчетный счет не должен совпадать с лицевым счетом")
				validation.ValidateIf(tbBankLicschet, accountsOverlap, "Лицевой счет не должен совпадать с расчетным счетом")
			Else
				validation.MarkValid(tbBankBIK)
				validation.MarkValid(tbBankKorrschet)
				validation.MarkValid(tbBankSchet)
				validation.MarkValid(tbBankLicschet)
			End If

			Return validation.Validated
		End Function

		''' <summary>
		''' Авто заполнение значения закладки КОД на основе параметра ИНН
		''' </summary>
		Private Sub SyncKodFromInn()
			Dim validation As New ValidationContext(tipValidation)
			' Kod is filled only when the type uses a first name, the INN passes the static check,
			' and Kod is empty or exactly four characters long. A five-character code the user
			' typed is left untouched. For example, INN "1234567890" with an empty Kod sets Kod to
			' "1234".
			If ((CType(Me.cmbTypes.SelectedItem, ContactType2)).UsesFirstName And ValidationContext.ValidateINN(Me.txtINN.Text)) AndAlso (Me.txtKod.Text.Trim = String.Empty Or (Me.txtKod.Text.Trim <> String.Empty And Me.txtKod.Text.Length = 4)) Then
				Dim value As String = Me.txtINN.Text.Substring(0, 4)
				' Comparing first skips a needless assignment. Any assignment that changes the
				' text raises txtKod.TextChanged, which RefreshFormState handles, and that reruns
				' validation.
				If Not Me.txtKod.Text.Equals(value) Then
					Me.txtKod.Text = value
				End If
			End If
		End Sub

		''' <summary>
		''' Установка ComboBox'у выбора категории паспорта списка значений
		''' </summary>
		Private Sub BindPassportCategories()
			' The entry's key becomes SelectedValue. ValidateForm and RefreshFormState compare
			' that key against AccountCategoryBO.PassportID.
			Me.cbPassport.DataSource = Me.AccountCategory.PassportCategories
			Me.cbPassport.DisplayMember = "Value"
			Me.cbPassport.ValueMember = "Key"
		End Sub

		''' <summary>
		''' Копирование адреса при включенной галочке Копировать даные
		''' </summary>
		Private Sub OnMainAddressChanged(ByVal sender As Object, ByVal e As EventArgs) _
			Handles lnkCopyFullPostAddress.LinkClicked, _
				tbAddress.TextChanged, _
				tbCity.TextChanged, _
				tbPostIndex.TextChanged, _
				tbCountry.TextChanged

			' This runs on every keystroke in the main address boxes and on the copy link, but
			' mirrors the address only while chbCopy is ticked. Changing only cbRegion does not
			' trigger this handler.
			If chbCopy.Checked Then
				Me.tbPostIndex2.Text = Me.tbPostIndex.Text
				Me.cbRegion2.Text = Me.cbRegion.Text
				Me.tbCity2.Text = Me.tbCity.Text
				Me.tbAddress2.Text = Me.tbAddress.Text
				Me.tbCountry2.Text = Me.tbCountry.Text
			End If
		End Sub

		''' <summary>
		''' Central handler for the type, passport and most field edits. It finishes by recomputing
		''' whether OK may be pressed, so the button always reflects the latest input.
		''' cmbTypes.SelectedIndexChanged is also handled by OnContactTypeChanged.
		''' </summary>
		Private Sub RefreshFormState(ByVal sender As Object, ByVal e As EventArgs) _
			Handles cmbTypes.SelectedIndexChanged, _
				tbMiddleName.TextChanged, _
				tbFirstName.TextChanged, _
				tbLastName.TextChanged, _
				tbShortName.TextChanged, _
				txtFullName.TextChanged, _
				tbBankSchet.TextChanged, _
				tbBankKorrschet.TextChanged, _
				tbBankBIK.TextChanged, _
				txtINN.TextChanged, _
				txtKPP.TextChanged, _
				txtOgrn.TextChanged, _
				tbBankLicschet.TextChanged, _
				rbBankStructured.CheckedChanged, _
				cbPassport.SelectedValueChanged, _
				txtPassportNumber.TextChanged, _
				txtPassportSeries.TextChanged, _
				txtKod.TextChanged, _
				txtBIK.TextChanged

			If chbCopy.Checked Then
				CopyMainAddress()
			End If

			' The passport category gets a 4-character series and a 6-character number; every
			' other category allows 25. MaxLength limits typing only, so text already in a box is
			' not shortened.
			If TypeOf cbPassport.SelectedValue Is Guid Then
				If CType(cbPassport.SelectedValue, Guid) = AccountCategoryBO.PassportID Then
					Me.txtPassportSeries.MaxLength = 4
					Me.txtPassportNumber.MaxLength = 6
				Else
					Me.txtPassportSeries.MaxLength = 25
					Me.txtPassportNumber.MaxLength = 25
				End If
			End If
			If Not IsNothing(cmbTypes.SelectedItem) Then
				' The check compares the item's ToString caption, so it depends on that text
				' exactly. For that type the label reads ОГРНИП, moves 11 pixels left to fit the
				' longer caption, and the KPP box is hidden.
				If (cmbTypes.SelectedItem.ToString = "Физическое лицо") Then
					lblOgrn.Text = "ОГРНИП:"
					lblOgrn.Location = New System.Drawing.Point(336, 136)
					lblContactKpp.Visible = False
					txtKPP.Visible = False
				Else
					lblOgrn.Text = "ОГРН:"
					lblOgrn.Location = New System.Drawing.Point(347, 136)
					lblContactKpp.Visible = True
					txtKPP.Visible = True
				End If
			End If
			' Kod is synced only when the INN changed. Editing Kod itself never triggers an
			' overwrite from the INN.
			If CType(sender, Control).Name = Me.txtINN.Name Then
				SyncKodFromInn()
			End If
			' The extract button follows OK, so it is usable only when the whole form validates.
			Me.btnOk.Enabled = Me.ValidateForm()
			Me.btnExtractFromEGRUL.Enabled = Me.btnOk.Enabled
		End Sub

		Private Sub OnCopyAddressToggled(ByVal sender As System.Object, ByVal e As System.EventArgs) _
			Handles chbCopy.CheckedChanged

			' Ticking the box locks the second address and copies the main one into it. Unticking
			' unlocks it and keeps the copied text so it can be edited.
			tbPostIndex2.ReadOnly = chbCopy.Checked
			cbRegion2.Enabled = Not chbCopy.Checked
			tbCity2.ReadOnly = chbCopy.Checked
			tbAddress2.ReadOnly = chbCopy.Checked
			tbCountry2.ReadOnly = chbCopy.Checked

			If chbCopy.Checked Then
				CopyMainAddress()
				tbPostIndex2.BackColor = SystemColors.Control
			Else
				tbPostIndex2.BackColor = SystemColors.Window
			End If
		End Sub

		''' <summary>
		''' Копирование адреса
		''' </summary>
		Private Sub CopyMainAddress()
			' Performs the same copy as OnMainAddressChanged, but unconditionally. The callers
			' check chbCopy before calling it.
			tbPostIndex2.Text = tbPostIndex.Text
			cbRegion2.Text = cbRegion.Text
			tbCity2.Text = tbCity.Text
			tbAddress2.Text = tbAddress.Text
			tbCountry2.Text = tbCountry.Text
		End Sub

		''' <summary>
		''' ct is used without a null check.
		''' </summary>
		Private Sub OnContactTypeChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbTypes.SelectedIndexChanged
			Dim ct As ContactType2 = DirectCast(Me.cmbTypes.SelectedItem, ContactType2)

			' Person: surname, first name, middle name and sex are shown and enabled, and the
			' license account is shown. Full name, short name, Kod, BIK and director are hidden.
			If ct.IsPerson Then
				' Изменения внешнего вида
				lblLName.Text = "Фамилия:"
				lblFName.Text = "Имя:"
				lblMName.Text = "Отчество:"

				tbShortName.Visible = False
				lblShortName.Visible = False

				lblFullName.Visible = False
				txtFullName.Visible = False

				lblFName.Visible = True
				lblMName.Visible = True
				lblLName.Visible = True

				tbFirstName.Visible = True
				tbFirstName.Enabled = True

				tbMiddleName.Visible = True
				tbMiddleName.Enabled = True

				tbLastName.Visible = True
				tbLastName.Enabled = True

				lblSex.Visible = True

				rMale.Visible = True
				rMale.Enabled = True

				rFemale.Visible = True
				rFemale.Enabled = True

				lblBankLicschet.Visible = True
				tbBankLicschet.Visible = True

				txtKod.Visible = False
				lblKod.Visible = False

				txtBIK.Visible = False
				lblBIK.Visible = False

				txtDirector.Visible = False
				lblDirector.Visible = False

			ElseIf ct.AllowsAccreditation Then
				' Изменения внешнего вида
				lblFullName.Visible = True
				' Accreditation types show full name, short name and director. All person-only
				' fields and the license account are hidden.
				txtFullName.Visible = True

				lblLName.Visible = False
				tbLastName.Visible = False

				tbShortName.Visible = True
				lblShortName.Visible = True

				lblFName.Visible = False
				tbFirstName.Visible = False

				lblMName.Visible = False
				tbMiddleName.Visible = False
				tbMiddleName.Enabled = False

				lblSex.Visible = False

				rMale.Visible = False
				rMale.Enabled = False

				rFemale.Visible = False
				rFemale.Enabled = False

				lblBankLicschet.Visible = False
				tbBankLicschet.Visible = False

				txtKod.Visible = False
				lblKod.Visible = False

				txtDirector.Visible = True
				lblDirector.Visible = True

			ElseIf ct.ShowBankFields OrElse ct.ShowAccountFields OrElse ct.ShowRegistrationFields OrElse ct.HasCustomFields OrElse ct.IsSpecial Then
				' Изменения внешнего вида
				lblLName.Visible = False
				' These types differ from the accreditation branch only in also hiding BIK and Kod
				' explicitly.
				tbLastName.Visible = False

				lblShortName.Visible = True
				lblFullName.Visible = True

				tbShortName.Visible = True
				txtFullName.Visible = True

				txtBIK.Visible = False
				lblBIK.Visible = False

				lblKod.Visible = False
				txtKod.Visible = False

				lblFName.Visible = False
				tbFirstName.Visible = False
				tbFirstName.Enabled = False

				lblMName.Visible = False
				tbMiddleName.Visible = False
				tbMiddleName.Enabled = False

				lblSex.Visible = False

				rMale.Visible = False
				rMale.Enabled = False

				rFemale.Visible = False
				rFemale.Enabled = False

				lblBankLicschet.Visible = False
				tbBankLicschet.Visible = False

				txtDirector.Visible = True
				lblDirector.Visible = True

			ElseIf ct.UsesNameParts Then
				' Изменения внешнего вида
				lblFName.Visible = False
				' UsesNameParts is the only branch that shows BIK and Kod together, with Kod
				' captioned as a correspondent account. This matches the BIK and 20-digit checks
				' in ValidateForm.
				tbFirstName.Visible = False
				tbFirstName.Enabled = False

				lblLName.Visible = False
				tbLastName.Visible = False

				lblMName.Visible = False
				tbMiddleName.Visible = False
				tbMiddleName.Enabled = False

				lblMName.Visible = False

				txtKod.Visible = True
				lblKod.Visible = True
				tbBankKorrschet.Visible = True

				lblSex.Visible = False

				rMale.Visible = False
				rMale.Enabled = False

				rFemale.Visible = False
				rFemale.Enabled = False

				lblBankLicschet.Visible = False
				tbBankLicschet.Visible = False

				lblBIK.Visible = True
				txtBIK.Visible = True

				lblFullName.Visible = True
				txtFullName.Visible = True

				lblShortName.Visible = True
				tbShortName.Visible = True

				txtDirector.Visible = True
				lblDirector.Visible = True

			ElseIf ct.UsesFirstName Then
				' UsesFirstName shows Kod, captioned "Код", and hides BIK.
				lblLName.Visible = False
				tbLastName.Visible = False

				lblShortName.Visible = True
				tbShortName.Visible = True

				lblFullName.Visible = True
				txtFullName.Visible = True

				lblKod.Visible = True
				txtKod.Visible = True

				lblBIK.Visible = False
				txtBIK.Visible = False

				lblFName.Visible = False
				tbFirstName.Visible = False
				tbFirstName.Enabled = False

				lblMName.Visible = False
				tbMiddleName.Visible = False
				tbMiddleName.Enabled = False

				lblSex.Visible = False

				rMale.Visible = False
				rMale.Enabled = False

				rFemale.Visible = False
				rFemale.Enabled = False

				lblBankLicschet.Visible = False
				tbBankLicschet.Visible = False

				txtDirector.Visible = True
				lblDirector.Visible = True
			End If

			' The Kod caption is set outside the branch chain, so it follows UsesFirstName even
			' when an earlier branch matched.
			If ct.UsesFirstName Then
				lblKod.Text = "Код: "
			Else
				lblKod.Text = "Кор. счет: "
			End If

			'' В этом блоке идет избавление от ошибки с появлением ¤
			'' Она связана с тем, что бывает ошибочно запихивается в тот контрол, который скрыт. И если его не убрать, то будет выходить ошибка
			If tbFirstName.Visible AndAlso tbFirstName.Text = "¤" Then
				tbFirstName.Text = ""
			End If

			' Order matters here. A box that stays visible loses the placeholder first, and a box
			' that becomes hidden gets the placeholder only if it is empty. A name the user typed
			' before switching type is kept. Each change raises tbFirstName.TextChanged and so
			' triggers RefreshFormState.
			If Not tbFirstName.Visible AndAlso tbFirstName.Text = "" Then
				tbFirstName.Text = "¤"
			End If

			' The extract button is offered only for non-person types.
			btnExtractFromEGRUL.Visible = Not ct.IsPerson

			UpdateAccreditedState()
			UpdatePassportVisibility()
		End Sub

		Private Sub SaveContact(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
			' The Finally block restores the cursor on every exit, including the early Returns.
			Me.Cursor = Cursors.WaitCursor
			Try
				' Duplicates are checked first. If the user declines, nothing is checked for
				' permission or written. ValidateDuplicates has already set DialogResult to None,
				' so the dialog does not close.
				If Not (ValidateDuplicates()) Then
					Return
				End If
				' введённые сведения
				Dim row As ContactDS.ContactRow = BuildContactRow()
				' newID stays Guid.Empty unless a new contact is created below.
				Dim newID As Guid = Guid.Empty

				' Permissions are checked only in enterprise mode. The Create or Update command is
				' chosen by IsNew, within the project group of the current process.
				If g_IsEnterprise Then

					' требуется проверка прав доступа
					Dim accessGranted As Boolean = False

					Dim group As ProjectGroup = ProjectGroupController.Instance.GetByManProcId(ManProcessId)
					If Me.IsNew Then
						accessGranted = PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, group, AppCommands.CommonEmployer.Create)
					Else
						accessGranted = PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, group, AppCommands.CommonEmployer.Update)
					End If

					If accessGranted = False Then
						Alert.Warning(Me, PermissionChecker.NotEnoughAccessLevel())
						Return
					End If
				End If

				' Only a new form that is not bound to an existing contact creates a record. Every
				' other case updates ContactData with the edited row.
				If Me.IsNew AndAlso Not Me.IsExistingContact Then
					newID = ContactBO.Create(ContactData, Nothing)
					ContactController.AddLogsForRow(row, "Создана запись ", AMAState.ManProcId, Nothing)
				Else
					ContactBO.Update(ContactData, row, ManProcessId, Nothing)
					ContactController.AddLogsForRow(row, "Изменена запись ", AMAState.ManProcId, Nothing)
				End If

				If Me.CloneBindings Then
					' Bindings are copied from ContactId onto newID.
					DeptorContactsBO.CloneBindingsToContact(newID, ContactId)
				End If

				'Прикрепляем контрагента к должнику
				If CBool(chLinkCurrentDebtor.Tag) And chLinkCurrentDebtor.Checked And (Not (DebtorId = Guid.Empty)) Then
					' A link is made only when the checkbox's Tag converts to True, the box is
					' ticked and DebtorId is set. All three operands are evaluated because And
					' does not short-circuit. An existing contact links by its row id, and a new
					' one by newID.
					If (Me.IsExistingContact) Then
						DeptorContactsBO.Insert(DebtorId, row.contact_id, Nothing)
					Else
						DeptorContactsBO.Insert(DebtorId, newID, Nothing)
					End If
				End If
			Catch ex As Exception
				' On any failure the error is shown and DialogResult is reset, so the dialog stays
				' open with the user's edits.
				Alert.ShowErrorBox(ex)
				Me.DialogResult = DialogResult.None
			Finally
				Me.Cursor = Cursors.Default
			End Try
		End Sub

		''' <summary>
		''' Returns False only when the user declines a duplicate prompt. For a new contact the
		''' checks run in the order INN, OGRN, full name, short name, and only the first check that
		''' finds matches asks the question. Accepting it ends the checks. An existing contact is
		''' checked only when its name changed, by name and INN together.
		''' </summary>
		Private Function ValidateDuplicates() As Boolean
			Dim fullName As String
			Dim message As String = String.Empty

			If CType(Me.cmbTypes.SelectedItem, ContactType2).IsPerson Then
				' For example, last name "A", first name "B" and an empty middle name give "A B".
				' A middle name is appended with a leading space only when it is not empty.
				fullName = Me.tbLastName.Text.Trim + " " + Me.tbFirstName.Text.Trim + CStr(IIf(Me.tbMiddleName.Text.Trim = String.Empty, "", " " + Me.tbMiddleName.Text.Trim))
				' message rebuilds the stored name from row 0 of ContactData, skipping null parts.
				' The update branch compares it with fullName to detect a rename.
				If Not ContactData.Contact(0).IslastnameNull() Then message = ContactData.Contact(0).lastname
				If Not ContactData.Contact(0).IsfirstnameNull() Then message = message + " " + ContactData.Contact(0).firstname
				If Not ContactData.Contact(0).IsmiddlenameNull() Then message = message + " " + ContactData.Contact(0).middlename
			Else
				' Non-person types compare only the lastname column with tbLastName.
				fullName = Me.tbLastName.Text.Trim
				If Not ContactData.Contact(0).IslastnameNull() Then message = ContactData.Contact(0).lastname
			End If

			If Me.IsNew Then
				Dim inn As String = Me.txtINN.Text.Trim
				' The lookup excludes the contact being edited by passing ContactId.
				Dim dsExistsByINN As ContactDS = ContactBO.ExistsByINN(inn, Me.ContactId)
				If dsExistsByINN.Contact.Count > 0 Then
					If (Not Alert.YesNo(Me, Me.BuildDuplicateMessage(dsExistsByINN, inn, "") + (vbCrLf + "Создать нового контрагента?"))) Then
						Me.DialogResult = Windows.Forms.DialogResult.None
						Return False
					End If
				Else
					Dim ogrn As String = Me.txtOgrn.Text.Trim
					Dim dsExistsByOgrn As ContactDS = ContactBO.ExistsByOgrn(ogrn, Me.ContactId)
					If dsExistsByOgrn.Contact.Count > 0 Then
						' The omitted second argument is what makes BuildDuplicateMessage head its
						' text with ОГРН instead of ИНН.
						If (Not Alert.YesNo(Me, Me.BuildDuplicateMessage(dsExistsByOgrn, , ogrn) + (vbCrLf + "Создать нового контрагента?"))) Then
							Me.DialogResult = Windows.Forms.DialogResult.None
							Return False
						End If
					Else
						Dim dsExistsByName As ContactDS = ContactBO.ExistsByName(fullName, Me.ContactId, Nothing)
						If dsExistsByName.Contact.Count > 0 Then
							If (Not Alert.YesNo(Me, Me.BuildDuplicateByName(dsExistsByName, fullName) + (vbCrLf + "Создать нового контрагента?"))) Then
								Me.DialogResult = Windows.Forms.DialogResult.None
								Return False
							End If
						ElseIf Not String.IsNullOrEmpty(tbShortName.Text.Trim) Then
							' The short name is searched only when it is not blank and the
							' full-name search found nothing.
							Dim shortname_ As String = tbShortName.Text.Trim
							Dim dsExistsByShortName As ContactDS = ContactBO.ExistsByShortName(shortname_, Me.ContactId)
							If dsExistsByShortName.Contact.Count > 0 Then
								If (Not Alert.YesNo(Me, Me.BuildDuplicateByName(dsExistsByShortName, shortname_) + (vbCrLf + "Создать нового контрагента?"))) Then
									Me.DialogResult = Windows.Forms.DialogResult.None
									Return False
								End If
							End If
						End If
					End If
				End If
			Else
				'здесь не можем искать по ShortName т.к. при изменении ФИО короткое имя меняется и не совпадает со старым
				If fullName <> message Then
					' Both the name and the INN are sent, so a rename prompts only when another
					' contact matches that combination.
					Dim dsExistsByNameINN As ContactDS = ContactBO.ExistsByNameINN(fullName, Me.txtINN.Text.Trim, Me.ContactId)
					If dsExistsByNameINN.Contact.Count > 0 Then
						If (Not Alert.YesNo(Me, Me.BuildDuplicateByName(dsExistsByNameINN, fullName) + (vbCrLf + "Изменить имя контрагента?"))) Then
							Me.DialogResult = Windows.Forms.DialogResult.None
							Return False
						End If
					End If
				End If
			End If
			Return True
		End Function

		''' <summary>
		''' Сообщение о наличии контрагента с указанным именем
		''' </summary>
		Private Function BuildDuplicateByName(ByVal dsContacts As ContactDS, ByVal contactName As String) As String
			' The text is the header followed by the address and INN of the first matching row
			' that has either one. The loop exits after that row, so only one contact is described
			' even when several match.
			Dim sb As StringBuilder = New StringBuilder
			sb.AppendFormat("Контрагент с именем '{0}' уже существует", contactName).Append((ChrW(13) & ChrW(10)))
			For Each contactRow As ContactDS.ContactRow In dsContacts.Contact
				Dim strAddress As String
				Dim inn As String = String.Empty
				With contactRow
					strAddress = StringUtils.Address(.post_index, .region1, .city, .a_address, StringUtils.AddressForm.View)
					If Not .IsinnNull Then
						inn = .inn
					End If
				End With
				' Rows with neither an address nor an INN are skipped. For example, if the first
				' row is blank and the second has an address but no INN, only the second row's
				' address line is added.
				If strAddress <> String.Empty OrElse inn <> String.Empty Then
					If strAddress <> String.Empty Then
						sb.Append("Адрес ").Append(strAddress + vbCrLf)
					End If
					If inn = String.Empty Then
						Exit For
					End If
					sb.Append("ИНН ").Append(inn + vbCrLf)
					Exit For
				End If
			Next contactRow
			Return sb.ToString
		End Function

		''' <summary>
		''' Сообщение с списком контрагентов имеющих переданные значения ИНН и Огрн
		''' </summary>
		''' <param name="dsContacts">Существующий контрагент</param>
		''' <param name="innOrName">значение ИНН</param>
		''' <param name="defaultValue">значение ОГРН, если ИНН не указан</param>
		Private Function BuildDuplicateMessage(ByVal dsContacts As ContactDS, Optional ByVal innOrName As String = "", Optional ByVal defaultValue As String = "") As String
			Dim sb As StringBuilder = New StringBuilder
			' A non-empty innOrName selects ИНН and its value. Otherwise the header uses ОГРН with
			' defaultValue, so ("", "123") yields "Контрагент с ОГРН '123' уже существует".
			sb.AppendFormat("Контрагент с {0} '{1}' уже существует", IIf(String.IsNullOrEmpty(innOrName), "ОГРН", "ИНН"), IIf(String.IsNullOrEmpty(innOrName), defaultValue, innOrName)).Append((ChrW(13) & ChrW(10)))

			For Each contactRow As ContactDS.ContactRow In dsContacts.Contact
				Dim Address As String = StringUtils.Address(contactRow.post_index, contactRow.region1, contactRow.city, contactRow.a_address, StringUtils.AddressForm.View)
				Dim fullName As String = StringUtils.FullName(contactRow.firstname, contactRow.middlename, contactRow.lastname)

				' As in BuildDuplicateByName, only the first row with a name or an address is
				' described. The name comes before the address, and the loop stops after that row.
				If Address <> String.Empty OrElse fullName <> String.Empty Then

					If fullName <> String.Empty Then
						sb.Append(fullName + vbCrLf)
					End If

					If Address = String.Empty Then
						Exit For
					End If
					sb.Append("Адрес ").Append(Address + vbCrLf)
					Exit For
				End If
			Next
			Return sb.ToString
		End Function
	End Class
End Namespace
