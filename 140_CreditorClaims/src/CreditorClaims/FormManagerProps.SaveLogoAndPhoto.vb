' Copies the manager properties dialog into the first manager row of the form's dataset, and
' handles the logo, photo and correspondence-address controls that feed that save. The OK handler
' fills the row from the controls and persists it through ManagerBO, creating or updating. It then
' stores the header and logo settings through HeaderBO and writes the logo to disk. The logo
' controls share LogoPath and the scale combo text: the dialog's FileOk event sets LogoPath, each
' scale change redraws the preview, and Save re-reads both to compute the stored size. The photo
' controls switch HasPhoto between a loaded picture and a default image chosen by gender, and Save
' stores the picture only while HasPhoto is set.
Imports System.ComponentModel
Imports OBVEVO.Data
Imports OBVEVO.Data.ManagerDS
Imports OBVEVO.Common
Imports OBVEVO.Data.BO
Imports OBVEVO.Data.DBCommon
Imports OBVEVO.UIBase
Imports OBVEVO.WebForms
Imports GALRIRIX.PrintEnvelope
Imports GALRIRIX.PrintEnvelopeAPI
Imports GARTARO.Data.CS
Imports GARTARO.NameDeclension.Data
Imports GARTARO.NameDeclension.Data.Interfaces
Imports OBVEVO.Domain.Declension
Imports OBVEVO.Common.Validation
Imports OBVEVO.Domain.Address
Imports OBVEVO.Reports
Imports System.Web.Script.Serialization
Imports OBVEVO.NameDeclension.Forms.Controls
Imports System.IO
Imports System.Drawing.Imaging

Namespace CreditorClaims
	Partial Public Class FormManagerProps
		Inherits System.Windows.Forms.Form

#Region "Данные формы"
		'Дополнительные данные по форме:

#End Region

#Region "События формы"
		''' <summary>
		''' Обработка нажатия на кнопку "Применить"
		''' </summary>
		''' <param name="sender"></param>
		''' <param name="e"></param>
		''' <remarks></remarks>
		Private Sub Save(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
			' When the check fails, DialogResult is reset to None so the OK click does not close
			' the form.
			If Not IsLimitedAccess() Then
				Alert.ShowAccessDenyMessage()
				Me.DialogResult = Windows.Forms.DialogResult.None
				Return
			End If
			' If the name fields no longer match the stored declension and the user picks the
			' first dialog button, saving stops and the declension form opens instead; the user
			' has to press OK again to save.
			If Not IsNameDeclensionUnchanged() AndAlso ShowNameChangeDialog() = CustomMessageBox.CustomButtonResult.Button1 Then
				RefreshNameDeclension()
				lnkNameDeclension.OpenDeclensionForm("Склонение ФИО управляющего")
				DeclensionPending = False
				Return
			End If
			Me.Cursor = Windows.Forms.Cursors.WaitCursor
			Dim manager As ManagerDS.ManagerRow
			Try
				' Runs before the row is touched, so an exception here skips the whole save and
				' the Catch keeps the form open.
				LicenseManager2.SetElrolorNumber(tbFirstName.Text, tbLastName.Text, tbMiddleName.Text, tbManagerElrolorRegNum.Text)


				' Every write below goes to row 0 of ManagerData; the form edits only that row.
				manager = ManagerData.Manager(0)

				' Index 0 stores True and index 1 stores False; any other index, such as -1 when
				' nothing is selected, leaves the stored value unchanged.
				If cmbManagerGender.SelectedIndex = 0 Then
					SetDbValue(manager, "sex", "True", DBTypeEnum.Boolean)
				End If
				If cmbManagerGender.SelectedIndex = 1 Then
					SetDbValue(manager, "sex", "False", DBTypeEnum.Boolean)
				End If

				SetDbValue(manager, "phone", tbPhone.Text, DBTypeEnum.String)
				SetDbValue(manager, "celphone", tbCell.Text, DBTypeEnum.String)
				SetDbValue(manager, "fax", tbFax.Text, DBTypeEnum.String)
				SetDbValue(manager, "email", tbEmail.Text, DBTypeEnum.String)
				SaveSroInfo(manager)
				SetDbValue(manager, "a_region", tbLegalRegion.Text, DBTypeEnum.String)
				SetDbValue(manager, "a_index", tbLegalIndex.Text, DBTypeEnum.String)
				SetDbValue(manager, "a_city", tbLegalCity.Text, DBTypeEnum.String)
				SetDbValue(manager, "a_address", tbLegalAddress.Text, DBTypeEnum.String)
				SetDbValue(manager, "passport_series", linkPassportInfo.Passport.Serial, DBTypeEnum.String)
				SetDbValue(manager, "passport_number", linkPassportInfo.Passport.Number, DBTypeEnum.String)
				SetDbValue(manager, "passport_given", linkPassportInfo.Passport.GivenBy, DBTypeEnum.String)
				' A code that is empty or made only of dashes, such as "-" or "---", is stored as
				' Nothing; any other code is kept as typed, dashes included. The ?. operator keeps
				' a Nothing code from throwing.
				Dim passportCode As String = If(String.IsNullOrWhiteSpace(linkPassportInfo.Passport.GivenCode?.Replace("-", "")), Nothing, linkPassportInfo.Passport.GivenCode)
				SetDbValue(manager, "passport_code", passportCode, DBTypeEnum.String)
				If linkPassportInfo.Passport.GivenDate IsNot Nothing Then
					SetDbValue(manager, "passport_date", linkPassportInfo.Passport.GivenDate.Value, DBTypeEnum.[Date])
				Else
					SetDbValue(manager, "passport_date", Nothing, DBTypeEnum.[Date])
				End If

				' Birth place and date are written straight to the typed row rather than through
				' SetDbValue; a missing birth date becomes DB null.
				manager.place_birth = linkPassportInfo.Passport.BirthPlace
				If linkPassportInfo.Passport.BirthDate IsNot Nothing Then
					manager.date_birth = linkPassportInfo.Passport.BirthDate.Value
				Else
					manager.Setdate_birthNull()
				End If


				SetDbValue(manager, "h_region", tbHomeRegion.Text, DBTypeEnum.String)
				SetDbValue(manager, "h_index", tbHomeIndex.Text, DBTypeEnum.String)
				SetDbValue(manager, "h_city", tbHomeCity.Text, DBTypeEnum.String)
				SetDbValue(manager, "h_address", tbHomeAddress.Text, DBTypeEnum.String)
				SetDbValue(manager, "diploma_number", tbDiplomaNumber.Text, DBTypeEnum.String)
				' The selected index is stored as the integer code of the default postal address;
				' CStr is needed because SetDbValue receives the value as text.
				SetDbValue(manager, "default_post_address", CStr(cmbDefaultAddress.SelectedIndex), DBTypeEnum.[Integer])
				SetDbValue(manager, "inn", tbInn.Text, DBTypeEnum.String)
				' An invalid SNILS does not block the save; an empty string is stored in its
				' place.
				If Validation.ValidationContext.ValidateSNILS(tbSnils.Text) Then
					SetDbValue(manager, "snils", tbSnils.Text, DBTypeEnum.String)
				Else
					SetDbValue(manager, "snils", String.Empty, DBTypeEnum.String)
				End If

				SetDbValue(manager, "russian_post_login", tBoxRussianPostLogin.Text.Trim(), DBTypeEnum.String)
				' The password and token are encrypted only when they are non-empty after
				' trimming; a blank entry is stored as an empty string, not as an encrypted empty
				' value.
				SetDbValue(manager, "russian_post_password", If(tBoxRussianPostPass.Text.Trim() <> String.Empty, Util.EncriptString(tBoxRussianPostPass.Text.Trim()), tBoxRussianPostPass.Text.Trim()), DBTypeEnum.String)
				SetDbValue(manager, "russian_post_token", If(tBoxRussianPostToken.Text.Trim() <> String.Empty, Util.EncriptString(tBoxRussianPostToken.Text.Trim()), tBoxRussianPostToken.Text.Trim()), DBTypeEnum.String)
				SetDbValue(manager, "elrolor_login", tBoxElrolorLogin.Text.Trim(), DBTypeEnum.String)
				' Unlike the two fields above, this password and the ones below are encrypted
				' untrimmed, even when empty.
				Dim elrolorPass = Util.EncriptString(tBoxElrolorPass.Text)
				SetDbValue(manager, "elrolor_pswd", elrolorPass, DBTypeEnum.String)
				' The folder name is generated from the row as it has been filled so far.
				SetDbValue(manager, "filestorage", FileStorageBO.GenerateManagerRootFolderName(manager), DBTypeEnum.String)
				SetDbValue(manager, "analitics_login", tBoxAnltkslogin.Text.Trim(), DBTypeEnum.String)
				Dim anltksPass = Util.EncriptString(tBoxAnltksPass.Text)
				SetDbValue(manager, "analitics_pswd", anltksPass, DBTypeEnum.String)
				SetDbValue(manager, "arbitr_login", tBoxArbitrLogin.Text.Trim(), DBTypeEnum.String)
				Dim arbitrPass = Util.EncriptString(tBoxArbitrPass.Text)
				SetDbValue(manager, "arbitr_pass", arbitrPass, DBTypeEnum.String)
				Dim rsitLogin As String
				' The login gets the Tag of rbCustomer as a prefix when that button is checked,
				' and the Tag of rbManager otherwise.
				rsitLogin = CStr(IIf(rbCustomer.Checked, rbCustomer.Tag, rbManager.Tag)) & tbRsitLogin.Text.Trim()
				SetDbValue(manager, "rsit_login", rsitLogin, DBTypeEnum.String)
				Dim rsitPass = Util.EncriptString(tbRsitPassword.Text)
				SetDbValue(manager, "rsit_password", rsitPass, DBTypeEnum.String)
				SetDbValue(manager, "elrolor_regnum", tbManagerElrolorRegNum.Text, DBTypeEnum.String)

				' Reception times are stored as short time strings in the current culture's
				' format.
				manager.reception_time_begin = dtpReceptionTimeBegin.Value.ToShortTimeString()
				manager.reception_time_end = dtpReceptionTimeEnd.Value.ToShortTimeString()
				' The photo is re-encoded as JPEG from whatever the picture box shows, so the
				' stored bytes are the resized display image and not the original file.
				If HasPhoto Then
					Dim photoStream As New MemoryStream()
					pbManagerPhoto.Image.Save(photoStream, ImageFormat.Jpeg)
					manager.foto_image = photoStream.ToArray()
				Else
					manager.Setfoto_imageNull()
				End If

				' The signature is stored as PNG only when the flag is set and an image is
				' present; otherwise the column is set to null.
				If (HasSignature = True) And
						(Not IsNothing(pbManagerSign.Image)) Then
					Dim signatureStream As New MemoryStream()
					pbManagerSign.Image.Save(signatureStream, ImageFormat.Png)
					manager.sign_image = signatureStream.ToArray()
				Else
					manager.Setsign_imageNull()
				End If

				'сохраняем склонения, если они есть
				If lnkNameDeclension.DeclensionId <> Guid.Empty Then
					' The declension is written before the manager row is saved; a declension_id
					' already on the row is never replaced.
					Dim declensionDAO = DeclensionDAOFactory.CreateForPerson(DB.g_Connection)
					declensionDAO.AddOrUpdate(lnkNameDeclension.DeclensionInfo, lnkNameDeclension.DeclensionId)
					If manager.Isdeclension_idNull Then
						manager.declension_id = lnkNameDeclension.DeclensionId
					End If
				End If

				' Create returns the new id, which the header save below needs. On update, the
				' added-documents JSON is reloaded first, and an empty result is stored as null.
				If Me.IsCreating Then
					ManagerId = ManagerBO.Create(ManagerData, WorkspaceState.AccessLevel)
				Else
					Dim addedDocs As String = ManagerBO.GetAddedDocumentsJSON(ManagerId)
					If Not String.IsNullOrEmpty(addedDocs) Then
						manager.added_documents = addedDocs
					Else
						manager.Setadded_documentsNull()
					End If
					ManagerBO.Update(ManagerData)
				End If

				' A contact is created only when none has the same INN; single quotes are doubled
				' so the filter expression stays valid.
				If Me.IsMandatoryCheck OrElse Me.IsCreating Then
					Dim contactDS = ContactBO.GetAll(String.Format("inn = '{0}'", tbInn.Text.Replace("'", "''")))
					If contactDS.Contact.Rows.Count = 0 Then
						ContactBO.CreateContactOnBasisManager(manager)
						AMABaseController.Instance.DoCommand("Refresh")
					End If
				End If
				Dim logoFileNewName = String.Empty
				Dim logoBuffer As Long = 100
				Dim logoWidth As Long = 0
				Dim logoHeight As Long = 0
				Dim logo_image As Byte() = Nothing
				' Without a logo the values keep their defaults: 100 percent, zero size, no bytes
				' and an empty name. If reading the file fails, the empty Catch leaves whatever
				' was not yet assigned at its default.
				If LogoPath <> String.Empty Then
					Try
						Dim percent As String = cmbScaleFactors.Text
						' The last character of the scale text is dropped before parsing, so
						' "150%" gives 150.
						logoBuffer = Long.Parse(percent.Substring(0, percent.Length - 1))
						Dim img As Image = Image.FromFile(LogoPath)
						Dim logoStream As New MemoryStream
						img.Save(logoStream, ImageFormat.Png)
						logo_image = logoStream.ToArray()
						' The name is built from the current tick count, so every save produces a
						' new file name.
						logoFileNewName = DateTime.Now.Ticks & ".png"
						' Example: a 200x80 image at 150 percent gives 300x120. The division is
						' floating-point and is rounded when assigned back to Long.
						logoWidth = img.Width * logoBuffer / 100
						logoHeight = img.Height * logoBuffer / 100
					Catch
					End Try
				End If


				' Updates an existing header row for this manager and inserts one otherwise. The
				' LogoPath = String.Empty argument is True when no logo file is chosen.
				If HeaderBO.GetByID(ManagerId).Header.Count > 0 Then
					HeaderBO.Update(ManagerId, CType(cmbHeaders.SelectedValue, Guid), logoFileNewName, LogoPath = String.Empty, logoBuffer, logoWidth, logoHeight, logo_image)
				Else
					HeaderBO.Insert(ManagerId, CType(cmbHeaders.SelectedValue, Guid), logoFileNewName, LogoPath = String.Empty, logoBuffer, logoWidth, logoHeight, logo_image)
				End If

				' сохранение логотипа в папку 
				GeneratorUtil.SaveLogoToDisk(ManagerId)

				' Success path: OK closes the dialog and DialogAccepted records that it was
				' accepted.
				Me.Cursor = Windows.Forms.Cursors.Default
				Me.DialogResult = Windows.Forms.DialogResult.OK
				DialogAccepted = True
				If TypeOf AMABaseController.Instance Is AnalyticsController Then CType(AMABaseController.Instance, AnalyticsController).DoCommand("Refresh")

				' The statistic is sent only when the stored header document was not this header
				' and the combo now selects it. Missing HeaderData or an empty header table counts
				' as Guid.Empty.
				Dim prevSelectedHeaderId As Guid = DBCommon.GetGuid(DBCommon.HeaderDocumentId.Bankruptcy)
				If If(HeaderData?.Header.FirstOrDefault()?.document_id, Guid.Empty) <> prevSelectedHeaderId Then
					If CType(Me.cmbHeaders.SelectedValue, Guid) = prevSelectedHeaderId Then
						CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.Header_DefaultHeaderSelected, Nothing)
					End If
				End If

			Catch ex As Exception
				' On any failure the error is shown and the form stays open; values already
				' written to the row remain in ManagerData.
				Alert.ShowErrorBox(ex)
				Me.DialogResult = Windows.Forms.DialogResult.None
			End Try
		End Sub
		''' <summary>
		''' Обработка нажатия на кнопку выбора логотипа
		''' </summary>
		''' <param name="sender"></param>
		''' <param name="e"></param>
		''' <remarks></remarks>
		Private Sub BrowseLogo(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLogoSelect.Click
			Try
				OpenLogoDialog.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
				' The FileOk handler sets LogoPath before ShowDialog returns; on cancel LogoPath
				' keeps its previous value.
				OpenLogoDialog.ShowDialog(Me)
				' The scale is reset to 100% on every browse, even when the dialog is cancelled.
				cmbScaleFactors.Text = "100%"
				RefreshLogoPreview()
				btnResetLogo.Enabled = (LogoPath <> String.Empty)
				btnOk.Enabled = ValidateAllFields()
			Catch ex As System.ArgumentException
				' An invalid file name is reported together with the current LogoPath.
				Alert.Warning(Me, LogoPath & vbCrLf & "Неправильное имя файла.")
			End Try
		End Sub
		''' <summary>
		''' Обработка события закрытия диалога выбора файла с логотипом
		''' </summary>
		''' <param name="sender"></param>
		''' <param name="e"></param>
		''' <remarks></remarks>
		Private Sub OnLogoFileSelected(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles OpenLogoDialog.FileOk
			LogoPath = OpenLogoDialog.FileName
		End Sub
		Private Sub RefreshLogoPreview()
			Try
				' The scroll position is reset so the centring below is measured from the panel
				' origin.
				pnlPreview.AutoScrollPosition = New Point(0, 0)

				Dim percent As String = cmbScaleFactors.Text.Replace("%", "")
				' "150%" becomes 1.5. Values outside 0.1 to 5 leave the preview untouched. Text
				' that cannot be parsed goes to the generic Catch, which clears the preview.
				Dim scaleFactor As Double = CType(percent, Double) / 100
				If scaleFactor < 0.1 OrElse scaleFactor > 5 Then
					Return
				End If

				Dim img As Image
				If Not String.IsNullOrEmpty(LogoPath) Then
					img = Image.FromFile(LogoPath)

					' The preview bitmap has the scaled size in 24-bit RGB on a white background,
					' so transparent areas show as white; 200x80 at 1.5 gives 300x120.
					Dim bmp As New Bitmap(CInt(img.Width * scaleFactor), CInt(img.Height * scaleFactor), System.Drawing.Imaging.PixelFormat.Format24bppRgb)
					bmp.SetResolution(img.HorizontalResolution, img.VerticalResolution)

					Dim g As Graphics = Graphics.FromImage(bmp)
					g.Clear(Color.White)
					g.ScaleTransform(scaleFactor, scaleFactor)

					g.DrawImage(img, 0, 0)

					' A smaller bitmap is centred: a 200-pixel-high panel with a 120-pixel bitmap
					' gives Top = 40. A larger one sits at 0 and is scrolled.
					If (bmp.Height < Me.pnlPreview.Height) Then
						pbLogoPreview.Top = CInt((Me.pnlPreview.Height - bmp.Height) / 2)
					Else
						pbLogoPreview.Top = 0
					End If

					If (bmp.Width < Me.pnlPreview.Width) Then
						pbLogoPreview.Left = CInt((Me.pnlPreview.Width - bmp.Width) / 2)
					Else
						pbLogoPreview.Left = 0
					End If

					pbLogoPreview.Image = bmp

					lblInitSize.Text = img.Width & "x" & img.Height & " пикс."
					lblNewSize.Text = Math.Round(img.Width * scaleFactor) & "x" & Math.Round(img.Height * scaleFactor) & " пикс."
				End If
			Catch ex As OutOfMemoryException
				Alert.Warning(Me, "Не удалось загрузить изображение логотипа из файла " & LogoPath & vbCrLf & "(вожможно изображение имеет неверный формат).")
				LogoPath = ""
				pnlPreview.AutoScrollPosition = New Point(0, 0)
				pbLogoPreview.Image = Nothing
			Catch
				pbLogoPreview.Image = Nothing
			End Try
			' The scale combo is enabled only while a preview image exists.
			If pbLogoPreview.Image Is Nothing Then
				cmbScaleFactors.Enabled = False
			Else
				cmbScaleFactors.Enabled = True
			End If
		End Sub
		''' <summary>
		''' Проверка коэффициента масштабирования и обновление предпросмотра логотипа
		''' </summary>
		''' <param name="sender"></param>
		''' <param name="e"></param>
		''' <remarks></remarks>
		Private Sub ValidateScaleAndRefresh(ByVal sender As Object, ByVal e As System.EventArgs)
			Try
				' Uses the same 10 to 500 range as the 0.1 to 5 check in RefreshLogoPreview; text
				' that is not an integer skips the refresh without a message.
				Dim bufferSize As Long = Long.Parse(cmbScaleFactors.Text.Replace("%", ""))
				If bufferSize > 500 OrElse bufferSize < 10 Then Return
			Catch
				Return
			End Try
			RefreshLogoPreview()
		End Sub

		Private Sub OnPreviewRefresh(sender As Object, e As EventArgs) Handles cmbScaleFactors.SelectedIndexChanged
			' Runs when an item is picked from the list; typed text is handled when the combo
			' loses focus.
			RefreshLogoPreview()
		End Sub
		''' <summary>
		''' Обработка нажатия на кнопку очистки настроек логотипа
		''' </summary>
		''' <param name="sender"></param>
		''' <param name="e"></param>
		''' <remarks></remarks>
		Private Sub ClearLogo(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnResetLogo.Click
			btnResetLogo.Enabled = False
			pbLogoPreview.Enabled = False
			cmbScaleFactors.Enabled = False

			LogoPath = String.Empty

			' An empty scale makes RefreshLogoPreview fail to parse, which clears the preview and
			' disables the combo.
			cmbScaleFactors.Text = String.Empty

			RefreshLogoPreview()
			btnOk.Enabled = ValidateAllFields()
		End Sub
		''' <summary>
		''' Проверка правильности коэффициентов масштабирования
		''' </summary>
		''' <param name="sender"></param>
		''' <param name="e"></param>
		''' <remarks></remarks>
		Private Sub NormalizeScaleText(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbScaleFactors.Leave
			Try
				Dim bufferSize As Long = Long.Parse(cmbScaleFactors.Text.Replace("%", ""))
				' On leaving the combo, a value that is out of range or unparsable resets to
				' "100%" and redraws. A valid value is rewritten in normal form, for example "150"
				' becomes "150%".
				If bufferSize < 10 OrElse bufferSize > 500 Then
					cmbScaleFactors.Text = "100%"
					RefreshLogoPreview()
				Else
					cmbScaleFactors.Text = CStr(bufferSize)
					cmbScaleFactors.Text &= "%"
					Return
				End If
			Catch
				cmbScaleFactors.Text = "100%"
				RefreshLogoPreview()
			End Try
		End Sub
		''' <summary>
		''' Обработка нажатия на кнопку "Печать конвертов"
		''' </summary>
		''' <param name="sender"></param>
		''' <param name="e"></param>
		''' <remarks></remarks>
		Private Sub PrintEnvelope(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPrintEnvelope.Click
			' A single envelope is built; the sender is filled from the default address of
			' WorkspaceState.CurrentManagerId, not from ManagerId.
			Dim datas(0) As Global.GALRIRIX.PrintEnvelope.Data
			datas(0) = New Global.GALRIRIX.PrintEnvelope.Data
			EnvelopeBuilder.FillFromAddress(datas(0), WorkspaceState.CurrentManagerId, Guid.Empty, AddressKind.DefaultAddress, Nothing)
			' The recipient name is the short SRO name, or the full membership text when the short
			' name is empty.
			datas(0).ToName = CStr(IIf(tbShortSRO.Text.Equals(String.Empty), tbMemberOf.Text, tbShortSRO.Text))

			' Recipient index and address are filled only when the SRO address JSON is present;
			' otherwise they keep the values a new Data object has.
			If Not ManagerData.Manager(0).Issro_address_jsonNull Then
				Dim addressModel As New AddressModel(ManagerData.Manager(0).sro_address_json)
				datas(0).ToIndex = addressModel.индекс
				datas(0).ToAddr = StringUtils.GetFullSROAddressForEnvelope("", addressModel.субъект.text, addressModel.район.text, addressModel.город.text, addressModel.улица.text, addressModel.дом, addressModel.корпус, addressModel.квартира)
			End If

			Global.GALRIRIX.PrintEnvelopeAPI.PrintEnvelope.ShowPrintPreview(Me, datas)
		End Sub
		''' <summary>
		''' Обработка нажатия на фотографию управляющего 
		''' </summary>
		''' <param name="sender"></param>
		''' <param name="e"></param>
		''' <remarks></remarks>
		Private Sub OnPhotoLinkClicked(sender As Object, e As EventArgs) Handles pbManagerPhoto.Click
			' A click works as a toggle. With a photo loaded it resets to the default picture;
			' without one it opens file selection and changes the hint only if a file was loaded.
			If Me.HasPhoto Then
				ResetPhoto()
				ShowBrowsePhotoHint()
				Return
			End If
			If SelectPhotoFromFile() Then ShowResetPhotoHint()
		End Sub

		Private Sub OnPhotoResetClick(sender As Object, e As EventArgs)
			' Only redraws the default picture when no user photo is loaded.
			If Not Me.HasPhoto Then ResetPhoto()
		End Sub
		''' <summary>
		''' Обработка нажатия на ссылку фотографии управляющего
		''' </summary>
		''' <param name="sender"></param>
		''' <param name="e"></param>
		''' <remarks></remarks>
		Private Sub OnPhotoLabelClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles linkManagerPhoto.LinkClicked
			' Same toggle as a click on the picture box.
			If Me.HasPhoto Then
				ResetPhoto()
				ShowBrowsePhotoHint()
				Return
			End If
			If SelectPhotoFromFile() Then ShowResetPhotoHint()
		End Sub
		''' <summary>
		''' загрузка фотографии по умочанию
		''' </summary>
		''' <remarks></remarks>
		Private Sub ResetPhoto()
			'загружаем фотографию по умочанию
			If cmbManagerGender.SelectedIndex = 0 Then
				' Index 0 shows the male image; any other index, including no selection, shows the
				' female image. Clearing HasPhoto makes Save store a null photo.
				pbManagerPhoto.Image = IconList.GetImage("user_man.png")
			Else
				pbManagerPhoto.Image = IconList.GetImage("user_woman.png")
			End If
			Me.HasPhoto = False
		End Sub
		''' <summary>
		''' загрузка новой фотографии управляющего
		''' </summary>
		''' <returns></returns>
		''' <remarks></remarks>
		Private Function SelectPhotoFromFile() As Boolean
			Try
				OpenFotoDialog.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
				If OpenFotoDialog.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
					Dim Foto As Image = Image.FromFile(OpenFotoDialog.FileName)
					' The loaded image goes through ImageResizer before display, and Save stores
					' this resized image.
					Dim resizerAdapter As New ImageResizer(33, 33)
					pbManagerPhoto.Image = resizerAdapter.ResizeImage(Foto)
					Me.HasPhoto = True
					Return True
				Else
					Return False
				End If
			Catch ex As System.ArgumentException
				' An invalid file name gives this message; any other failure, including an
				' unreadable image format, gives the format message below.
				Alert.Warning(Me, "Неправильное имя файла.")
				Return False
			Catch
				Alert.Warning(Me, "Неправильный формат файла.")
				Return False
			End Try
		End Function
		''' <summary>
		''' подсказка для выбора фотографии из файла
		''' </summary>
		''' <remarks></remarks>
		Private Sub ShowBrowsePhotoHint()
			' Sets the link and both tooltips to the "load" state after a reset.
			linkManagerPhoto.Text = "Загрузить"
			ttPopupHelp.SetToolTip(linkManagerPhoto, "Выбрать фотографию из файла...")
			ttPopupHelp.SetToolTip(pbManagerPhoto, "Выбрать фотографию из файла...")
		End Sub
		''' <summary>
		''' подсказка для сброса фотографии
		''' </summary>
		''' <remarks></remarks>
		Private Sub ShowResetPhotoHint()
			' Sets the link and both tooltips to the "reset" state after a photo is loaded.
			linkManagerPhoto.Text = "Сбросить"
			ttPopupHelp.SetToolTip(linkManagerPhoto, "Сбросить фотографию в настройки по умолчанию...")
			ttPopupHelp.SetToolTip(pbManagerPhoto, "Сбросить фотографию в настройки по умолчанию...")
		End Sub
		Private Sub EditCorrespondenceAddress(sender As Object, e As EventArgs) Handles linkCorAddress.Click
			Dim adrMan As String = String.Empty
			' The current JSON is passed to the address form, or an empty string when the column
			' is null.
			If Not Me.ManagerData.Manager(0).Iscorresp_address_jsonNull Then adrMan = Me.ManagerData.Manager(0).corresp_address_json

			Dim frmAdr As New ManagerAddressForm(adrMan, LicenseManager2.CurrentLicense.license_id)
			frmAdr.Text = "Адрес для направления корреспонденции"
			If frmAdr.ShowDialog() = DialogResult.OK Then
				Try
					Dim jsonserial As New JavaScriptSerializer
					Dim addressModel As AddressModel = frmAdr.AddressModel
					Dim fulladr As String = addressModel.полныйАдрес

					' Sets the link text: a placeholder when the address is empty, or the first 65
					' characters plus "..." when it is longer. c_address always gets the full,
					' untruncated address.
					If fulladr.Length = 0 Then
						fulladr = "Введите адрес для направления корреспонденции"
					ElseIf fulladr.Length > 65 Then
						fulladr = addressModel.полныйАдрес.Substring(0, 65)
						fulladr &= "..."
					End If

					SetDbValue(Me.ManagerData.Manager(0), "corresp_address_json", frmAdr.AddressModelString, DBTypeEnum.String)
					SetDbValue(Me.ManagerData.Manager(0), "c_address", addressModel.полныйАдрес, DBTypeEnum.String)
					Me.linkCorAddress.Text = fulladr
				Catch ex As Exception
					' Any error is rethrown as a general exception with a fixed message; the
					' original exception is not attached.
					Throw New Exception("Ошибка при сохранении адреса для направлении корреспонденции")
				End Try
			End If
		End Sub

		Private Sub OnPhotoDefaultClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbManagerGender.SelectionChangeCommitted
			' A gender change redraws the default picture only when no user photo is loaded.
			If Not Me.HasPhoto Then ResetPhoto()
		End Sub
#End Region

	End Class

End Namespace
