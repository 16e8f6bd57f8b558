' Handles user actions on the manager properties form. It sets gender from the middle name and
' swaps the reception-time text boxes with date pickers. It opens help and portal pages, edits
' insurance, bank account and SRO data through child dialogs, loads a signature scan and runs the
' document scans tab. Most dialog handlers read the first row of ManagerData, or ManagerPropsRow,
' write the result back and then save it through BO.ManagerBO.Update. HasSignature and
' _currentSroName together track the signature file that is shown in pbManagerSign.
Imports OBVEVO.Domain.Address
Imports OBVEVO.Data
Imports OBVEVO.Common
Imports OBVEVO.UIBase
Imports GARTARO.Data.CS.Managers.Insurance.Models

Namespace CreditorClaims
Partial Public Class FormManagerProps

    Inherits System.Windows.Forms.Form

#Region "Управляющий"

    ''' <summary>
    ''' Combo index 0 is male and index 1 is female. If the check reports both flags, the second
    ''' assignment wins and the combo ends on female. Nothing changes when CheckGenderByMiddleName
    ''' returns False.
    ''' </summary>
    Private Sub SetGenderFromMiddleName()
        Dim isMale, isFemale As Boolean
        If StringUtils.CheckGenderByMiddleName(Me.tbMiddleName.Text, isMale, isFemale) Then
            If isMale Then
                Me.cmbManagerGender.SelectedIndex = 0
            End If
            If isFemale Then
                Me.cmbManagerGender.SelectedIndex = 1
            End If
            ' Only runs after a gender was recognised, and only when no photo has been loaded yet.
            If Not HasPhoto Then ResetPhoto()
        End If
    End Sub

    ''' <summary>
    ''' Handles Leave, not TextChanged, so gender is guessed once the user leaves the field rather
    ''' than on every keystroke. An empty middle name never overwrites a gender that was already
    ''' chosen.
    ''' </summary>
    Private Sub OnMiddleNameChanged(sender As Object, e As EventArgs) Handles tbMiddleName.Leave
        If Not String.IsNullOrEmpty(tbMiddleName.Text) Then
            SetGenderFromMiddleName()
        End If
    End Sub

#End Region

    Private Sub OpenBankrotSiteLink(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles linkOpenElrolor.LinkClicked
        Process.Start("http://old.bankrot.fedresurs.ru/ArbitrManagersList.aspx")
    End Sub

#Region "Почтовая отправка"

    ''' <summary>
    ''' The reception begin time appears as a text box, with a date picker in the same place. Each
    ''' change in the picker is copied into the text box, and the form is validated again so btnOk
    ''' is enabled only while every field passes.
    ''' </summary>
    Private Sub UpdateReceptionBeginFromPicker(sender As Object, e As EventArgs) Handles dtpReceptionTimeBegin.ValueChanged
        tbReceptionTimeBegin.Text = dtpReceptionTimeBegin.Text
        btnOk.Enabled = ValidateAllFields()
    End Sub

    ''' <summary>
    ''' Switches back to the text box as soon as the mouse leaves the picker, so only one of the two
    ''' controls is ever visible.
    ''' </summary>
    Private Sub ShowReceptionBeginText(sender As Object, e As EventArgs) Handles dtpReceptionTimeBegin.MouseLeave
        dtpReceptionTimeBegin.Visible = False
        tbReceptionTimeBegin.Visible = True
    End Sub

    ''' <summary>
    ''' Hovering over the text box or focusing it hides the text box and shows the picker in its
    ''' place.
    ''' </summary>
    Private Sub ShowReceptionBeginPicker(sender As Object, e As EventArgs) _
        Handles tbReceptionTimeBegin.MouseHover, tbReceptionTimeBegin.GotFocus
        tbReceptionTimeBegin.Visible = False
        dtpReceptionTimeBegin.Visible = True
    End Sub

    ''' <summary>
    ''' Same swap for the end time: the text box gives way to its picker on hover or focus.
    ''' </summary>
    Private Sub ShowReceptionEndPicker(sender As Object, e As EventArgs) _
        Handles tbReceptionTimeEnd.MouseHover, tbReceptionTimeEnd.GotFocus
        tbReceptionTimeEnd.Visible = False
        dtpReceptionTimeEnd.Visible = True
    End Sub

    ''' <summary>
    ''' Copies the picked end time into its text box and validates the form again, as for the begin
    ''' time.
    ''' </summary>
    Private Sub UpdateReceptionEndFromPicker(sender As Object, e As EventArgs) Handles dtpReceptionTimeEnd.ValueChanged
        tbReceptionTimeEnd.Text = dtpReceptionTimeEnd.Text
        btnOk.Enabled = ValidateAllFields()
    End Sub

    ''' <summary>
    ''' Restores the end-time text box once the mouse leaves its picker.
    ''' </summary>
    Private Sub ShowReceptionEndText(sender As Object, e As EventArgs) Handles dtpReceptionTimeEnd.MouseLeave
        dtpReceptionTimeEnd.Visible = False
        tbReceptionTimeEnd.Visible = True
    End Sub

    ''' <summary>
    ''' Формируем подпись к полю логина в зависимости от типа пользователя
    ''' </summary>
    Private Sub UpdateLoginLabel()
        ' Customers log in with a login name. Any other role uses an email address.
        If rbCustomer.Checked Then
            Me.lblRsitLogin.Text = "Логин:"
        Else
            Me.lblRsitLogin.Text = "Email:"
        End If
    End Sub
    ''' <summary>
    ''' Both radio buttons raise CheckedChanged when the selection moves between them, so each
    ''' handler simply rebuilds the label from the current state.
    ''' </summary>
    Private Sub OnCustomerRoleChanged(sender As Object, e As EventArgs) Handles rbCustomer.CheckedChanged
        UpdateLoginLabel()
    End Sub

    Private Sub OnOtherRoleChanged(sender As Object, e As EventArgs) Handles rbManager.CheckedChanged
        UpdateLoginLabel()
    End Sub


    ''' <summary>
    ''' Opens the page through the shell. If that throws, the error is logged and a browser process
    ''' is started directly with the same address.
    ''' </summary>
    Private Sub OpenDordadorAuthLink(sender As Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles linkRsitRu.LinkClicked
        Try
            WinAPIWrapper.ShellExecute("https://portal.example/auth/")
        Catch ex As Exception
            _log.Error(Convert.ToString("Error 2 goto url from LetterEdit for url " & "https://portal.example/auth/"), ex)
            Process.Start("iexplore.exe", "https://portal.example/auth/")
        End Try
    End Sub

    Private Sub OpenDatamartLink(sender As Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles linkDatamart.LinkClicked
        Try
            WinAPIWrapper.ShellExecute("https://portal.example/datamart/ui.php")
        Catch ex As Exception
            _log.Error(Convert.ToString("Error 2 goto url from LetterEdit for url " & "https://portal.example/datamart/ui.php"), ex)
            Process.Start("iexplore.exe", "https://portal.example/datamart/ui.php")
        End Try
    End Sub

    ''' <summary>
    ''' The address is built by appending a page fragment to the base link held in Settings.
    ''' </summary>
    Private Sub OpenRussianPostSettingsLink(sender As Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles linkPostSetting.LinkClicked
        Try
            WinAPIWrapper.ShellExecute(Settings.Instance.RussianPostSendingLink & "specification#/authorization-token")
        Catch ex As Exception
            _log.Error(Convert.ToString("Error 2 goto url from LetterEdit for url " & Settings.Instance.RussianPostSendingLink & "settings#/api-settings"), ex)
            Process.Start("iexplore.exe", Settings.Instance.RussianPostSendingLink & "settings#/api-settings")
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Needs at least one row in ManagerData.Manager. The insurance JSON and the separate name and
    ''' number columns from that row are handed to the insurance dialog.
    ''' </summary>
    Private Sub EditInsurance(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles linkOpenInsurance.LinkClicked
        Dim row = ManagerData.Manager(0)
        Dim insurance = DBCommon.StringDBValue(row, "insurance_json", DBCommon.DBTypeEnum.String)

        ' The empty-insurance flag is taken from the link text. The placeholder text means no
        ' contract has been entered yet.
        If linkOpenInsurance.Text = "Кликните, чтобы указать данные договора страхования ответственности" Then
            CommonInsurance.IsNullOrEmptyInsurance = True
        Else
            CommonInsurance.IsNullOrEmptyInsurance = False
        End If

        Dim form As New GARTARO.Data.CS.Managers.Insurance.Forms.FormInsuranceMain(insurance, DBCommon.StringDBValue(row, "ensurence_name", DBCommon.DBTypeEnum.String), DBCommon.StringDBValue(row, "ensurence_number", DBCommon.DBTypeEnum.String))
        If form.ShowDialog = DialogResult.OK Then
            ' The JSON produced by the dialog is stored in the row before the link text is rebuilt
            ' from it.
            DBCommon.SetDbValue(row, "insurance_json", CommonInsurance.GetJson, DBCommon.DBTypeEnum.String)

            ' "[]" is an empty list, so the placeholder prompt comes back. Otherwise the fresh
            ' contract is looked up, and Nothing means none of the stored contracts is still in
            ' force.
            If CommonInsurance.GetJson = $"[]" Then
                linkOpenInsurance.Text = "Кликните, чтобы указать данные договора страхования ответственности"
            Else
                Dim insuranceData = CommonInsurance.GetFreshInsurance

                If insuranceData Is Nothing Then
                    linkOpenInsurance.Text = "Истек срок договора страхования ответственности"
                Else
                    linkOpenInsurance.Text = $"Договор страхования ответственности с {insuranceData.Name} {insuranceData.Number}"
                End If

            End If

            ttPopupHelp.SetToolTip(linkOpenInsurance, linkOpenInsurance.Text)

            ' Once the dialog result is saved, the separate name and number columns are blanked if
            ' either one holds text. The JSON column then carries the insurance data.
            If (Not String.IsNullOrEmpty(DBCommon.StringDBValue(row, "ensurence_name", DBCommon.DBTypeEnum.String)) Or _
                Not String.IsNullOrEmpty(DBCommon.StringDBValue(row, "ensurence_number", DBCommon.DBTypeEnum.String))) Then
                DBCommon.SetDbValue(row, "ensurence_name", String.Empty, DBCommon.DBTypeEnum.String)
                DBCommon.SetDbValue(row, "ensurence_number", String.Empty, DBCommon.DBTypeEnum.String)

            End If
            ' The whole dataset is saved, including the new JSON and any cleared columns.
            BO.ManagerBO.Update(ManagerData)
        End If
    End Sub

    ''' <summary>
    ''' Opens the form with the tab at index 5 already selected.
    ''' </summary>
    Public Function ShowManagerDialog() As DialogResult
        tcProps.SelectedIndex = 5
        Return ShowDialog()
    End Function

    Private Sub ShowHeaderPreview(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles linkShowHeaderPreview.LinkClicked
        ' The combo index starts at 0 and header numbers start at 1, so selected index 0 previews
        ' header 1.
        Dim currentHeaderNumber = cmbHeaders.SelectedIndex + 1
        Dim form = New GARTARO.Data.CS.DocumentHeaderPreview.FormHeaderPreview(Me.ManagerPropsRow, currentHeaderNumber)
        form.ShowDialog()
    End Sub

    ''' <summary>
    ''' Opens the signature instruction page, then reports the opening as a statistic.
    ''' </summary>
    Private Sub OpenInstructionAndSendStatistics(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles linkSignAddHelp.LinkClicked
        Dim linkInstructionHelp As String = Interop.Instruction.InstructionUrlHelper.GetUrl(Interop.Instruction.InstructionUrlIds.ManagerMagick)
        OpenUrl(linkInstructionHelp)
        DirectCast(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.OpenManagerSignInstruction, Nothing)
    End Sub

    Private Sub SendDocumentsStatistic()
        DirectCast(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.dmManagerDocuments, Nothing)
    End Sub

    ''' <summary>
    ''' Same shell-then-browser fallback as the link handlers. This one logs only the exception
    ''' message, next to the address.
    ''' </summary>
    Private Sub OpenUrl(linkInstructionHelp As String)
        Try
            WinAPIWrapper.ShellExecute(linkInstructionHelp)
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при открытии сайта URL: {0}, Сообщение об ошибке: {1}", linkInstructionHelp, ex.Message)
            Process.Start("iexplore.exe", linkInstructionHelp)
        End Try
    End Sub

    ''' <summary>
    ''' One link toggles the signature: it removes a loaded signature, or opens the file picker when
    ''' there is none. The load statistic is sent after the picker closes, whether or not a file was
    ''' chosen.
    ''' </summary>
    Private Sub OnSignatureLinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles linkSignFileAction.LinkClicked
        If HasSignature Then
            ClearSignature()
        Else
            BrowseSignatureFile()
            DirectCast(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.LoadManagerSignImage, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' позволяет выбрать файл с подписью и отображаем его
    ''' </summary>
    Private Sub BrowseSignatureFile()
        Try
            ' Открываем диалоговое окно
            Dim ofd As New OpenFileDialog()
            ' Задаём фильтры
            ofd.Filter = "Графические файлы (*.gif;*.jpg;*.png)|*.gif;*.jpg;*.png"
            ' The file dialog starts in the user's desktop folder.
            ofd.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
            If ofd.ShowDialog(Me) = DialogResult.OK Then
                ' HasSignature is set before the image loads. If loading fails, LoadSignatureImage
                ' calls ClearSignature and resets it.
                HasSignature = True
                ' Получаем путь файла
                _currentSroName = ofd.FileName
                UpdateSignatureLinkText(HasSignature)
                LoadSignatureImage()
                OBVEVO.Analytics.GoogleAnalytics.Instance().SendAction("Подпись", "Загрузить скан подписи", "Загрузка скана подписи")
            End If
        Catch ex As Exception
            Alert.Warning(Me, "Ошибка при выборе изображения с подписью")
        End Try
    End Sub

    ''' <summary>
    ''' Clears the flag, the stored path and the picture, and returns the link to "Загрузить".
    ''' </summary>
    Private Sub ClearSignature()
        HasSignature = False
        _currentSroName = String.Empty
        UpdateSignatureLinkText(HasSignature)
        pbManagerSign.Image = Nothing
    End Sub

    ''' <summary>
    ''' в зависимости от наличия подписи изменяем необходимый отображаемый элемент
    ''' </summary>
    Private Sub UpdateSignatureLinkText(isNewSign As Boolean)
        If isNewSign Then
            linkSignFileAction.Text = "Удалить"
            lblSignIsNotLoaded.Visible = False
        Else
            linkSignFileAction.Text = "Загрузить"
            lblSignIsNotLoaded.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Loads the chosen file, turns white pixels transparent and limits the size to 630 pixels on
    ''' either side. Any failure logs the error, warns the user and clears the signature state.
    ''' </summary>
    Private Sub LoadSignatureImage()
        Dim ratio As Double
        Try
            ' Выбираем изображение
            Dim img As Image = Image.FromFile(_currentSroName)
            ' Keeps a reference to the image read from the file. MakeWhiteTransparent swaps img
            ' for a new bitmap through ByRef, and disposing the original then releases the file
            ' that Image.FromFile keeps open.
            Dim loadedImg As Image = img
            MakeWhiteTransparent(img)
            If img IsNot loadedImg Then loadedImg.Dispose()
            ' Если оно больше допустимого размера, то уменьшаем пропорционально
            If img.Width > 630 OrElse img.Height > 210 * 3 Then
                ' ProportionalScaleImage fills ratio. With a ratio of 0.5, for example, a 1260x420
                ' scan gives a 630x210 bitmap below.
                OBVEVO.Reports.GeneratorUtil.ProportionalScaleImage(img, 210 * 3, 210 * 3, ratio)
                ' Формируем новое изображение
                Dim b = New Bitmap(CInt(img.Width * ratio), CInt(img.Height * ratio), System.Drawing.Imaging.PixelFormat.Format32bppArgb)
                b.SetResolution(img.HorizontalResolution, img.VerticalResolution)
                Using g = Graphics.FromImage(b)
                    ' Clears to transparent first, so any area the scaled drawing does not cover
                    ' stays see-through.
                    g.Clear(Color.Transparent)
                    g.ScaleTransform(ratio, ratio)
                    g.DrawImage(img, 0, 0)
                    pbManagerSign.Image = b
                End Using
            Else
                pbManagerSign.Image = img
            End If
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при попытке отобразить изображение с подписью: {0}", ex)
            Alert.Warning(Me, "Ошибка при попытке отобразить изображение с подписью")
            ClearSignature()
        End Try
    End Sub

    ''' <summary>
    ''' Builds a copy of img, checks every pixel and hands the copy back through ByRef. The caller
    ''' must dispose the image it passed in. With isDarker, a pixel is replaced when each of its R,
    ''' G and B channels is at least that of colorToRemove. Otherwise all three channels must match
    ''' exactly. Alpha is never compared.
    ''' </summary>
    Private Sub ReplacePixelColors(ByRef img As Image, colorToRemove As Color, colorToChangeTo As Color, Optional isDarker As Boolean = True)
        Dim newImg = New Bitmap(img)
        'Для того чтобы сделать изображение прозрачным
        newImg.MakeTransparent()
        ' Uses GetPixel and SetPixel once per pixel, so the cost grows with width times height.
        For i = 0 To newImg.Width - 1
            For ii = 0 To newImg.Height - 1
                Dim currentColor As Color = newImg.GetPixel(i, ii)
                If (currentColor.IsEmpty OrElse currentColor.Name = "0") Then
                    currentColor = Color.Transparent
                End If

                If (isDarker) Then
                    ' With white as colorToRemove, only pixels whose channels are all 255 pass.
                    ' For example, (255,255,255) becomes transparent and (254,255,255) is kept.
                    If (currentColor.R >= colorToRemove.R AndAlso currentColor.G >= colorToRemove.G AndAlso currentColor.B >= colorToRemove.B) Then
                        newImg.SetPixel(i, ii, colorToChangeTo)
                    End If
                ElseIf (currentColor.R = colorToRemove.R AndAlso currentColor.G = colorToRemove.G AndAlso currentColor.B = colorToRemove.B) Then
                    newImg.SetPixel(i, ii, colorToChangeTo)
                End If

            Next

        Next

        img = newImg
    End Sub

    ''' <summary>
    ''' Сделать изображение с подписью (из светлого фона прозрачным)
    ''' </summary>
    ''' <param name="image">Изображение с подписью</param>
    Private Sub MakeWhiteTransparent(ByRef image As Image)
        ' Uses the isDarker comparison, so only pure white pixels, whatever their alpha, become
        ' transparent.
        ReplacePixelColors(image, Color.White, Color.Transparent, True)
    End Sub
    ''' <summary>
    ''' Сделать белый фон
    ''' </summary>
    ''' <param name="image">Изображение с подписью</param>
    Private Sub MakeTransparentToWhite(ByRef image As Image)
        ' Color.Transparent has RGB 255,255,255, so this replaces the same pure-white-channel
        ' pixels with opaque white.
        ReplacePixelColors(image, Color.Transparent, Color.White, True)
    End Sub


    Private Sub OnNameDeclensionClick(sender As Object, e As EventArgs) Handles lnkNameDeclension.Click
        ' When click arguments are supplied, they get the dialog title. The declension data is
        ' refreshed in every case.
        Dim ndea = DirectCast(e, OBVEVO.NameDeclension.Forms.Controls.NameDeclensionClickEventArgs)
        If ndea IsNot Nothing Then
            ndea.FormTitle = "Склонение ФИО управляющего"
        End If
        RefreshNameDeclension()
    End Sub

    Private Sub RefreshNameDeclension()
        ' Any gender text other than "Мужской", an empty one included, declines the name as
        ' female.
        lnkNameDeclension.IsWomen = cmbManagerGender.Text <> "Мужской"
        ' If an id is already attached, only the nominative parts are refreshed from the three
        ' name boxes.
        If lnkNameDeclension.DeclensionId <> Guid.Empty Then
            lnkNameDeclension.DeclensionInfo.Nominative.Lastname = tbLastName.Text
            lnkNameDeclension.DeclensionInfo.Nominative.Firstname = tbFirstName.Text
            lnkNameDeclension.DeclensionInfo.Nominative.Middlename = tbMiddleName.Text
        Else
            ' With no id on the link, a database decliner is created. It loads the declension
            ' saved on the row when the row has one, and otherwise builds one from the current
            ' name and gender.
            Dim decliner = GARTARO.NameDeclension.Core.DeclinerFactory.CreateForPersonWithDb(GARTARO.NameDeclension.Data.DeclensionDAOFactory.CreateForPerson(OBVEVO.Data.DB.g_Connection))
            If Not ManagerPropsRow.Isdeclension_idNull() Then
                lnkNameDeclension.DeclensionId = ManagerPropsRow.declension_id
                ' A stored declension is loaded first, and then its nominative parts are
                ' overwritten so they match what is typed now.
                lnkNameDeclension.DeclensionInfo = decliner.GetDeclensionById(ManagerPropsRow.declension_id)
                lnkNameDeclension.DeclensionInfo.Nominative.Lastname = tbLastName.Text
                lnkNameDeclension.DeclensionInfo.Nominative.Firstname = tbFirstName.Text
                lnkNameDeclension.DeclensionInfo.Nominative.Middlename = tbMiddleName.Text
            Else
                lnkNameDeclension.DeclensionInfo = decliner.GetDeclensionByName(tbLastName.Text, tbFirstName.Text, tbMiddleName.Text, cmbManagerGender.Text <> "Мужской")
            End If
        End If
    End Sub

    Private Sub EditBankAccount(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkOpenManagerAccount.LinkClicked, lnkOpen.LinkClicked
        Dim row = ManagerPropsRow
        ' A null or blank column becomes "{}", so the JSON helper always receives an object.
        Dim bankAccountProperiesJson = ""
        If Not row.Isbank_account_properties_jsonNull() Then
            bankAccountProperiesJson = row.bank_account_properties_json
        End If
        If String.IsNullOrWhiteSpace(bankAccountProperiesJson) Then
            bankAccountProperiesJson = "{}"
        End If

        Dim mappedModel = GARTARO.Data.CS.Managers.ManagerAccount.Models.ManagerAccountHelper.GetManagerAccountFromJson(bankAccountProperiesJson)
        Dim mainExternal = New GARTARO.Data.CS.Managers.ManagerAccount.ManagerAccountExternal(mappedModel,
                                                                            LicenseManager2.CurrentLicense.license_id, WorkspaceState.MaxSupportDate)
        ' The Using block disposes the account dialog after it closes. Changes are applied only
        ' when the dialog returns OK.
        Using form = New GARTARO.Data.CS.Managers.ManagerAccount.Forms.FormManagerAccount(mainExternal)
            If form.ShowDialog(Me) = DialogResult.OK Then
                DirectCast(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.dmBankInfo_LinkOpen, Nothing)
                ' The row, the link text, its tooltip and the database are all updated from the
                ' JSON the dialog returns.
                Dim newJson = mainExternal.GetModel()
                row.bank_account_properties_json = newJson
                lnkOpenManagerAccount.Text =
                    GARTARO.Data.CS.Managers.ManagerAccount.Models.ManagerAccountHelper.GetDisplayTextForManagerBankAccount(newJson)
                ttPopupHelp.SetToolTip(lnkOpenManagerAccount, lnkOpenManagerAccount.Text)
                BO.ManagerBO.Update(ManagerData)
            End If
        End Using

    End Sub
    ''' <summary>
    ''' Валидируем ввод только цифр-для поля 'номер в едином федаральном реестре'
    ''' </summary>
    Private Sub FilterDigitKeyPress(sender As Object, e As KeyPressEventArgs) Handles tbManagerElrolorRegNum.KeyPress
        ' Setting Handled blocks any key that is neither a digit nor a control character.
        ' Backspace and Ctrl+V still get through, and OnElrolorRegNumKeyUp cleans up pasted text.
        e.Handled = Not Char.IsDigit(e.KeyChar) AndAlso Not Char.IsControl(e.KeyChar)
    End Sub

    ''' <summary>
    ''' Если в поле "номер в едином федаральном реестре" копируется что-то не то, то вставляем только цифры
    ''' </summary>
    Private Sub OnElrolorRegNumKeyUp(sender As Object, e As KeyEventArgs) Handles tbManagerElrolorRegNum.KeyUp
        ' Strips everything but digits after each key release, so pasted text such as "12-34 5"
        ' becomes "12345". The caret is then placed at the end.
        Dim currentText = tbManagerElrolorRegNum?.Text
        If Not String.IsNullOrEmpty(currentText) AndAlso Not IsAllDigits(currentText) Then
            Dim stringBuilder = New System.Text.StringBuilder()
            For Each c As Char In currentText
                If Char.IsDigit(c) Then stringBuilder.Append(c)
            Next
            tbManagerElrolorRegNum.Text = stringBuilder.ToString()
            tbManagerElrolorRegNum.SelectionStart = tbManagerElrolorRegNum.Text.Length
        End If
    End Sub

    ''' <summary>
    ''' Returns True for an empty string because the loop never runs. The caller checks for an empty
    ''' value first.
    ''' </summary>
    Private Function IsAllDigits(str As String) As Boolean
        For Each c As Char In str
            If Not Char.IsDigit(c) Then Return False
        Next
        Return True
    End Function

    Private Sub LoadSroInfo(ByVal row As ManagerDS.ManagerRow)
        tbShortSRO.Text = DBCommon.StringDBValue(row, "shortsro", DBCommon.DBTypeEnum.String)
        tbMemberOf.Text = DBCommon.StringDBValue(row, "memberof", DBCommon.DBTypeEnum.String)
        tbSROInn.Text = DBCommon.StringDBValue(row, "sro_inn", DBCommon.DBTypeEnum.String)
        tbSROOgrn.Text = DBCommon.StringDBValue(row, "sro_ogrn", DBCommon.DBTypeEnum.String)
        tbMemberNo.Text = DBCommon.StringDBValue(row, "member_no", DBCommon.DBTypeEnum.String)
        ' Without address JSON the link shows the prompt to edit and its tooltip is left as it
        ' was. With JSON, an empty full address also shows the prompt, but the tooltip is set to
        ' that empty address.
        If Not row.Issro_address_jsonNull() Then
            Dim address = New AddressModel(row.sro_address_json)
            Dim srosAddress = address.полныйАдрес
            If srosAddress.Length = 0 Then
                srosAddress = "Нажмите кнопку ""Редактировать"" и введите адрес СРО"
            End If

            ttPopupHelp.SetToolTip(linkSROAddress, address.полныйАдрес)
            linkSROAddress.Text = srosAddress
        Else
            linkSROAddress.Text = "Нажмите кнопку ""Редактировать"" и введите адрес СРО"
        End If
    End Sub

    ''' <summary>
    ''' Copies the SRO text boxes back into the row. It is the reverse of LoadSroInfo, apart from
    ''' the address.
    ''' </summary>
    Private Sub SaveSroInfo(ByVal row As ManagerDS.ManagerRow)
        row.shortsro = tbShortSRO.Text
        row.memberof = tbMemberOf.Text
        row.sro_inn = tbSROInn.Text
        row.sro_ogrn = tbSROOgrn.Text
        row.member_no = tbMemberNo.Text
    End Sub

    ''' <summary>
    ''' Pushes unsaved edits into the row first, so the SRO dialog opens with what is currently
    ''' typed.
    ''' </summary>
    Private Sub EditSroInfo(sender As Object, e As EventArgs) Handles btnEditSRO.Click
        SaveSroInfo(ManagerData.Manager(0))
        Using form As New SroPropsForms.SroPropsForm(ManagerData.Manager(0))
            If form.ShowDialog() = DialogResult.OK Then

                ' Updates the in-memory row and the fields on screen before any database work, so
                ' the form shows the new values even if saving fails below.
                form.WriteToManagerRow(ManagerData.Manager(0))
                LoadSroInfo(ManagerData.Manager(0))

                Dim updManagerDs As ManagerDS = Nothing
                Try
                    ' The SRO values are written into a copy of the manager reloaded from the
                    ' database, and that copy is saved. Other unsaved edits in the form's own row
                    ' are not sent with it. A missing record, or a load or save failure, ends the
                    ' handler with at most a log entry and no message to the user.
                    updManagerDs = BO.ManagerBO.GetById(ManagerData.Manager(0).manager_id)
                    If (updManagerDs.Manager.Count = 0) Then
                        Return
                    End If
                Catch ex As Exception
                    _log.Error("Произошла ошибка при загрузке данных текущего АУ из базы, после закрытия формы Информация о СРО.", ex)
                    Return
                End Try
                Try
                    form.WriteToManagerRow(updManagerDs.Manager(0))
                    BO.ManagerBO.Update(updManagerDs)
                Catch ex As Exception
                    _log.Error("Произошла ошибка при сохранении данных СРО в базу, после закрытия формы Информация о СРО.", ex)
                    Return
                End Try

            End If
        End Using
    End Sub

    ''' <summary>
    ''' Initialises the documents tab lazily the first time it is selected, and refreshes it on
    ''' later visits.
    ''' </summary>
    Private Sub OnDocumentsTabSelecting(ByVal sender As Object, ByVal e As System.Windows.Forms.TabControlCancelEventArgs) Handles tcProps.Selecting
        If (e.TabPage Is tabDocumentsAM) Then
            LoadDocumentsTab(sender, e)
        End If
    End Sub

    Private Sub LoadDocumentsTab(ByVal sender As Object, ByVal e As System.Windows.Forms.TabControlCancelEventArgs)

        If (UcDocumentScansTab1.IsInitialized) Then
            UcDocumentScansTab1.RefreshPage()
        Else
            InitDocumentScans()
        End If
    End Sub

    Private Sub InitDocumentScans()
        Dim controller = New ManagerDocScanBridge()
        Dim docScanController = New GARTARO.FileStore.Core.Controllers.ManagerDocScanController(controller, ManagerId)
        If (UcDocumentScansTab1 IsNot Nothing) Then
            UcDocumentScansTab1.Init(docScanController, Nothing)
            ' Removing the handlers before adding them keeps a single subscription if
            ' initialisation runs more than once. Enter confirms the form and Escape cancels it.
            RemoveHandler UcDocumentScansTab1.KeyEnterPressed, AddressOf Me.ConfirmDocumentScans
            RemoveHandler UcDocumentScansTab1.KeyEscapePressed, AddressOf Me.CancelDocumentScans
            AddHandler UcDocumentScansTab1.KeyEnterPressed, AddressOf Me.ConfirmDocumentScans
            AddHandler UcDocumentScansTab1.KeyEscapePressed, AddressOf Me.CancelDocumentScans
        End If
    End Sub

    Private Sub OpenPassportScan(sender As Object, e As GARTARO.Data.CS.PassportDocument.Forms.PassportScanLinkClickedEventArgs) Handles linkPassportInfo.FormPassportScanLinkClicked
        ' The document type is passed as a lowercase Russian name. The INN and SNILS links below
        ' work the same way.
        Dim document As String = "паспорт"
        AddSimpleDocument(document)
    End Sub


    Private Sub OpenInnScan(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LnkAddINN.LinkClicked
        Dim document As String = "инн"
        AddSimpleDocument(document)
    End Sub

    Private Sub OpenSnilsScan(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LnkAddSNILS.LinkClicked
        Dim document As String = "снилс"
        AddSimpleDocument(document)
    End Sub

    Private Sub ConfirmDocumentScans()

        ' Only acts while btnOk is enabled, that is, while validation passes. DialogResult is set
        ' to OK before Save runs.
        If btnOk.Enabled Then
            DialogResult = DialogResult.OK
            Save(UcDocumentScansTab1, EventArgs.Empty)

            ' The form closes only if DialogResult is still OK after Save, so a Save that resets
            ' it keeps the form open.
            If (DialogResult = DialogResult.OK) Then
                Close()
            End If
        End If
    End Sub

    Private Sub CancelDocumentScans()
        DialogResult = DialogResult.Cancel
        Close()
    End Sub

    ''' <summary>
    ''' Each call builds a new bridge and controller for the current ManagerId, then shows the
    ''' add-document dialog modally.
    ''' </summary>
    Private Sub AddSimpleDocument(documentType As String)
        Dim controller = New ManagerDocScanBridge()
        Dim docScanController = New GARTARO.FileStore.Core.Controllers.ManagerDocScanController(controller, ManagerId)
        Dim form = New GARTARO.FileStore.Forms.AddSimpleDocumentForm(docScanController, documentType)
        form.ShowDialog(Me)
    End Sub

    ''' <summary>
    ''' The middle, first and last name boxes all pass their TextChanged event to OnNameTextChanged,
    ''' with the sender cast to TextBox.
    ''' </summary>
    Private Sub OnFirstTextBoxEvent(sender As Object, e As EventArgs) Handles tbMiddleName.TextChanged
        OnNameTextChanged(DirectCast(sender, TextBox), e)
    End Sub

    Private Sub OnSecondTextBoxEvent(sender As Object, e As EventArgs) Handles tbFirstName.TextChanged
        OnNameTextChanged(DirectCast(sender, TextBox), e)
    End Sub

    Private Sub OnThirdTextBoxEvent(sender As Object, e As EventArgs) Handles tbLastName.TextChanged
        OnNameTextChanged(DirectCast(sender, TextBox), e)
    End Sub

End Class
End Namespace
