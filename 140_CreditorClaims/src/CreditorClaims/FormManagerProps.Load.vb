' Fills the manager properties dialog from the database when it opens, or prepares a fresh manager
' row when no manager ID was given. OnFormLoad drives the sequence: scale the tabs for DPI, load
' or create the ManagerData row, load the letterhead list and reception hours, apply the logo
' zoom, and finally validate all fields to enable or disable OK. Several text boxes re-run
' ValidateAllFields on every TextChanged event, so the OK button always reflects the current
' input. In mandatory mode the Closing handler asks the user before the dialog may close.
' IsNameDeclensionUnchanged compares the stored row, the text boxes and the declension link to
' decide whether name declension needs checking; ShowNameChangeDialog shows the prompt for that
' check.
Imports OBVEVO.Data
Imports OBVEVO.Common
Imports GARTARO.Data.CS.Addresses
Imports GARTARO.Data.CS.Addresses.Models
Imports GARTARO.Data.CS.Managers.Insurance.Models
Imports GARTARO.Data.CS.Managers.ManagerAccount.Models
Imports OBVEVO.Domain.Address

Imports OBVEVO.Data.ExportImportPropertiesSettingsEnum.ExportImportBlocks

Imports OBVEVO.Domain.PassportDocument

Imports OBVEVO.Domain

Imports GARTARO.Data.CS.CustomMessageBox
Imports GARTARO.NameDeclension.Core.Interfaces
Imports AMA.WinForms.CommonDialogs


Namespace CreditorClaims
Partial Class FormManagerProps
    Inherits System.Windows.Forms.Form

    ' ID редактируемого управляющего
    ' Для вызова формы из матера выставляется isMandatory в True
    ' Путь к загруженному из базы логотипу

    Public ReadOnly Property ManagerPropsRow() As ManagerDS.ManagerRow
        Get
            ' Always the first row of ManagerData.Manager, so ManagerData must already be filled;
            ' OnFormLoad does that on both the create and edit paths.
            Return ManagerData.Manager.Item(0)
        End Get
    End Property

    ''' <summary>
    ''' Stored in the shared _isSaving field; UpdateEmailWarningVisibility reads it at the end of
    ''' loading to show or hide the warning label.
    ''' </summary>
    Public Property ShowEmailWarningText() As Boolean
        Get
            Return _isSaving
        End Get
        Set(ByVal value As Boolean)
            _isSaving = value
        End Set
    End Property

    Public Sub New(ByVal editedManagerId As Guid, Optional isMandatory As Boolean = False)
        ' The parameterless constructor runs first, so the controls exist before the tab pages are
        ' touched below.
        Me.New
        Me.ManagerId = editedManagerId ' для редактирования

        Me.IsMandatoryCheck = isMandatory
        ' In mandatory mode DialogAccepted starts False, so HandleClosing challenges any close
        ' until it is set to True.
        Me.DialogAccepted = Not isMandatory
        Me.HasPhoto = False
    End Sub

    ''' <summary>
    ''' Opens the editor with only one tab usable, e.g. "AuthTab" leaves just tabAuthData enabled
    ''' and selected; the manager is never treated as mandatory here.
    ''' </summary>
    Public Sub New(ByVal editedManagerId As Guid, tabName As String)
        Me.New
        Me.ManagerId = editedManagerId ' для редактирования

        Me.IsMandatoryCheck = False
        Me.DialogAccepted = Not Me.IsMandatoryCheck
        Me.HasPhoto = False

        If Not String.IsNullOrEmpty(tabName) Then
            ' All pages are disabled first; a tab name not matched below leaves every page
            ' disabled, while a null or empty name leaves the tabs untouched.
            For Each page As TabPage In tcProps.TabPages
                page.Enabled = False
            Next

            Select Case tabName
                Case "MainTab"
                    tabPropsGeneral.Enabled = True
                    tcProps.SelectedTab = tabPropsGeneral
                Case "ManagerAddressTab"
                    tabAddresses.Enabled = True
                    tcProps.SelectedTab = tabAddresses
                Case "InfoTab"
                    tabInfo.Enabled = True
                    tcProps.SelectedTab = tabInfo
                Case "ParamTab"
                    tabParams.Enabled = True
                    tcProps.SelectedTab = tabParams
                Case "AuthTab"
                    tabAuthData.Enabled = True
                    tcProps.SelectedTab = tabAuthData
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Scales the tab headers by the screen DPI relative to 96 and grows the form by the added tab
    ''' height, e.g. at 144 DPI the factor is 1.5, a 20-pixel tab becomes 30 and the form gets 10
    ''' pixels taller.
    ''' </summary>
    Private Sub ScaleTabControlForDpi()
        Using g As Graphics = Me.CreateGraphics()
            Dim dpiScale As Double = g.DpiX / 96.0F
            ' Guards against a zero DpiX, which would shrink the tabs to nothing.
            If dpiScale = 0 Then
                Return
            End If

            Dim tabHeight As Integer = tcProps.ItemSize.Height
            tcProps.ItemSize = New System.Drawing.Size(CInt(tcProps.ItemSize.Width * dpiScale), CInt(tabHeight * dpiScale))
            ' Measured after the resize, so the form grows by exactly what the tab strip gained
            ' and the page area keeps its size.
            Dim heightDelta As Double = tcProps.ItemSize.Height - tabHeight
            Me.Height = CInt(Me.Height + heightDelta)
        End Using
    End Sub

    Private Sub OnFormLoad(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Данная проверка нужна для работы дес. дисиплай
        Me.ScaleTabControlForDpi()

        ' An empty Guid as the manager ID means a new manager is being created.
        Me.IsCreating = ManagerId = Guid.Empty

        If IsCreating Then
            Text = "Свойства управляющего - Новый управляющий"
            ManagerData = New ManagerDS
            ' The new row is added to the fresh dataset so that ManagerPropsRow and later saving
            ' find it at index 0.
            Dim tempManager As ManagerDS.ManagerRow = BO.ManagerBO.NewManagerRow(ManagerData)

            ManagerData.Manager.AddManagerRow(tempManager)
            Me.LoadHeaders()
            btnPrintEnvelope.Enabled = False

            cmbManagerGender.SelectedIndex = 0
            tbLastName.Select()
            cmbDefaultAddress.SelectedIndex = 0
            ' Passing the blank new row makes LoadReceptionTimes fall back to the 10:00–18:00
            ' defaults.
            Me.LoadReceptionTimes(tempManager)
        Else
            Me.LoadManagerData()
            tbInn.Select()
        End If

        If WorkspaceState.IsSuperuser Then
            tbLastName.ReadOnly = False
            tbFirstName.ReadOnly = False
            tbMiddleName.ReadOnly = False
            tbManagerElrolorRegNum.ReadOnly = False
        End If

        ' For an existing manager the name boxes are disabled regardless of the superuser
        ' read-only change above.
        If Not IsCreating Then
            tbLastName.Enabled = False
            tbFirstName.Enabled = False
            tbMiddleName.Enabled = False

            ' The registration number can be typed only while it is empty; once stored it is
            ' locked and the link to look it up is hidden.
            If tbManagerElrolorRegNum.Text = String.Empty Then
                linkOpenElrolor.Visible = True
                tbManagerElrolorRegNum.Enabled = True
                tbManagerElrolorRegNum.Select()
            Else
                linkOpenElrolor.Visible = False
                tbManagerElrolorRegNum.Enabled = False
            End If
        End If

        ' Stays 100 when the manager has no header row or its logo_zoom is null; a stored 150 is
        ' shown as "150%".
        Dim scaleFactorValue As Int64 = 100 ' Значение в процентах по умолчанию
        Dim tempHeaderDS As HeaderDS = BO.HeaderBO.GetByID(ManagerId)

        If tempHeaderDS.Header.Count > 0 AndAlso Not tempHeaderDS.Header(0).Islogo_zoomNull Then
            scaleFactorValue = tempHeaderDS.Header(0).logo_zoom
        End If

        cmbScaleFactors.Text = scaleFactorValue.ToString & "%"

        Me.RefreshLogoPreview()

        If IsMandatoryCheck Then
            ' Only in mandatory mode is the gender guessed from the middle name.
            Me.SetGenderFromMiddleName()
        End If

        ' Validation runs after every field is filled so that OK starts in the correct state.
        btnOk.Enabled = ValidateAllFields()

        Me.SetPassportLinkState()

        Me.UpdateEmailWarningVisibility()
    End Sub

    Private Sub SetPassportLinkState()
        ' The passport link is marked as having active support only while MaxSupportDate is not
        ' yet past; the license ID is passed as its token.
        linkPassportInfo.SupportIsActive = WorkspaceState.MaxSupportDate >= DateTime.Now
        linkPassportInfo.Token = LicenseManager2.CurrentLicense.license_id
        linkPassportInfo.FormPassportScanLinkText = "Добавить копию паспорта"
        linkPassportInfo.ShowFormPassportScanLink = True
    End Sub

    Private Sub UpdateEmailWarningVisibility()
        lblEmailWarningText.Visible = ShowEmailWarningText
    End Sub

    ''' <summary>
    ''' Sets the label text only for a non-empty warning; an empty one keeps the previous text, and
    ''' visibility is governed separately by ShowEmailWarningText.
    ''' </summary>
    Public Sub ShowEmailWarning(ByVal warningText As String)
        If Not String.IsNullOrEmpty(warningText) Then
            lblEmailWarningText.Text = warningText
        End If
    End Sub

    Private Sub HandleClosing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' Whatever Alert.OkCancel returns becomes e.Cancel, so a True result keeps the form open.
        If IsMandatoryCheck AndAlso Not DialogAccepted Then
            e.Cancel = Alert.OkCancel(Me, "Для продолжения работы необходимо заполнить все обязательные свойства управляющего. Эти данные необходимы для корректной генерации документов." & vbCrLf + vbCrLf + "Нажмите ОК для продолжения, либо Отменить для завершения работы.")
        End If
    End Sub

    Private Sub LoadManagerData()
        ' Replaces ManagerData with the stored data; the manager is always read from row 0.
        ManagerData = BO.ManagerBO.GetById(ManagerId)
        Dim manager As ManagerDS.ManagerRow

        manager = ManagerData.Manager(0)

        Text = "Свойства управляющего - " & _
        StringUtils.FullName(DBCommon.StringDBValue(manager, "firstname", DBCommon.DBTypeEnum.String), _
            DBCommon.StringDBValue(manager, "middlename", DBCommon.DBTypeEnum.String), _
            DBCommon.StringDBValue(manager, "lastname", DBCommon.DBTypeEnum.String))

        tbLastName.Text = DBCommon.StringDBValue(manager, "lastname", DBCommon.DBTypeEnum.String)

        tbFirstName.Text = DBCommon.StringDBValue(manager, "firstname", DBCommon.DBTypeEnum.String)

        tbMiddleName.Text = DBCommon.StringDBValue(manager, "middlename", DBCommon.DBTypeEnum.String)

        ' A True sex value selects index 0, the same value that IsNameDeclensionUnchanged pairs
        ' with the text "Мужской".
        If DBCommon.BoolDBValue(manager, "sex") Then
            cmbManagerGender.SelectedIndex = 0
        Else
            cmbManagerGender.SelectedIndex = 1
        End If

        tbPhone.Text = DBCommon.StringDBValue(manager, "phone", DBCommon.DBTypeEnum.String)

        tbCell.Text = DBCommon.StringDBValue(manager, "celphone", DBCommon.DBTypeEnum.String)

        tbFax.Text = DBCommon.StringDBValue(manager, "fax", DBCommon.DBTypeEnum.String)

        tbEmail.Text = DBCommon.StringDBValue(manager, "email", DBCommon.DBTypeEnum.String)

        Me.LoadSroInfo(manager)
        tbLegalRegion.Text = DBCommon.StringDBValue(manager, "a_region", DBCommon.DBTypeEnum.String)

        tbLegalIndex.Text = DBCommon.StringDBValue(manager, "a_index", DBCommon.DBTypeEnum.String)

        tbLegalCity.Text = DBCommon.StringDBValue(manager, "a_city", DBCommon.DBTypeEnum.String)

        tbLegalAddress.Text = DBCommon.StringDBValue(manager, "a_address", DBCommon.DBTypeEnum.String)

        Dim passportDate As DateTime? = Nothing

        ' Comparing with Nothing tests against DateTime.MinValue, so a stored minimum date counts
        ' as no date.
        If Not manager.Ispassport_dateNull AndAlso manager.passport_date <> Nothing Then
            passportDate = manager.passport_date
        End If


        Dim birthDate As DateTime? = Nothing

        If Not manager.Isdate_birthNull AndAlso manager.date_birth <> Nothing Then
            birthDate = manager.date_birth
        End If

        ' Each null passport column becomes Nothing, so the link sees missing parts instead of
        ' default values.
        Dim passportInfo As New PassportInfo With
            {
            .Serial = If(manager.Ispassport_seriesNull, Nothing, manager.passport_series),
            .Number = If(manager.Ispassport_numberNull, Nothing, manager.passport_number),
            .GivenBy = If(manager.Ispassport_givenNull, Nothing, manager.passport_given),
            .GivenCode = If(manager.Ispassport_codeNull, Nothing, manager.passport_code),
            .GivenDate = passportDate,
            .BirthPlace = If(manager.Isplace_birthNull, Nothing, manager.place_birth),
            .BirthDate = birthDate,
            .ManagerPassport = True
            }

        linkPassportInfo.Passport = passportInfo

        tbHomeRegion.Text = DBCommon.StringDBValue(manager, "h_region", DBCommon.DBTypeEnum.String)

        tbHomeIndex.Text = DBCommon.StringDBValue(manager, "h_index", DBCommon.DBTypeEnum.String)

        tbHomeCity.Text = DBCommon.StringDBValue(manager, "h_city", DBCommon.DBTypeEnum.String)

        tbHomeAddress.Text = DBCommon.StringDBValue(manager, "h_address", DBCommon.DBTypeEnum.String)

        Dim ensurenceName As String = DBCommon.StringDBValue(manager, "ensurence_name", DBCommon.DBTypeEnum.String)
        Dim ensurence_number As String = DBCommon.StringDBValue(manager, "ensurence_number", DBCommon.DBTypeEnum.String)
        Dim insurance_json As String = DBCommon.StringDBValue(manager, "insurance_json", DBCommon.DBTypeEnum.String)

        ' The separate name and number columns take precedence; the insurance JSON list is
        ' consulted only when both are empty.
        If String.IsNullOrEmpty(ensurenceName) And
                String.IsNullOrEmpty(ensurence_number) Then
            If String.IsNullOrEmpty(insurance_json) Or
                    insurance_json = String.Format("[]") Then
                linkOpenInsurance.Text = "Кликните, чтобы указать данные договора страхования ответственности"
            Else
                CommonInsurance.SetListJson(insurance_json)
                ' GetFreshInsurance returning Nothing means the list holds entries but none is
                ' current, which is reported as an expired contract.
                Dim currentInsurance = CommonInsurance.GetFreshInsurance()
                If currentInsurance Is Nothing Then
                    linkOpenInsurance.Text = "Истек срок договора страхования ответственности"
                Else
                    linkOpenInsurance.Text = String.Format("Договор страхования ответственности с {0} {1}", currentInsurance.Name, currentInsurance.Number)
                End If
            End If

        Else
            linkOpenInsurance.Text = String.Format("Договор страхования ответственности с {0} {1}", ensurenceName, ensurence_number)

        End If

        ' The tooltip repeats the link text so a long contract name can be read in full.
        ttPopupHelp.SetToolTip(linkOpenInsurance, linkOpenInsurance.Text)
        Dim accountPropJson As String = DBCommon.StringDBValue(manager, "bank_account_properties_json", DBCommon.DBTypeEnum.String)
        lnkOpenManagerAccount.Text = ManagerAccountHelper.GetDisplayTextForManagerBankAccount(accountPropJson)
        ttPopupHelp.SetToolTip(lnkOpenManagerAccount, lnkOpenManagerAccount.Text)

        tbDiplomaNumber.Text = DBCommon.StringDBValue(manager, "diploma_number", DBCommon.DBTypeEnum.String)

        tbInn.Text = DBCommon.StringDBValue(manager, "inn", DBCommon.DBTypeEnum.String)

        tbSnils.Text = DBCommon.StringDBValue(manager, "snils", DBCommon.DBTypeEnum.String)


        tBoxAnltkslogin.Text = DBCommon.StringDBValue(manager, "analitics_login", DBCommon.DBTypeEnum.String)
        ' Passwords are decrypted only when present; a null or empty column yields an empty box
        ' without calling DecriptString.
        If manager.Isanalitics_pswdNull OrElse String.IsNullOrEmpty(manager.analitics_pswd) Then
            tBoxAnltksPass.Text = String.Empty
        Else
            tBoxAnltksPass.Text = Util.DecriptString(DBCommon.StringDBValue(manager, "analitics_pswd", DBCommon.DBTypeEnum.String))
        End If

        tBoxArbitrLogin.Text = DBCommon.StringDBValue(manager, "arbitr_login", DBCommon.DBTypeEnum.String)

        If manager.Isarbitr_passNull OrElse String.IsNullOrEmpty(manager.arbitr_pass) Then
            tBoxArbitrPass.Text = String.Empty
        Else
            tBoxArbitrPass.Text = Util.DecriptString(DBCommon.StringDBValue(manager, "arbitr_pass", DBCommon.DBTypeEnum.String))
        End If

        tBoxElrolorLogin.Text = DBCommon.StringDBValue(manager, "elrolor_login", DBCommon.DBTypeEnum.String)

        If manager.Isefir_pswdNull OrElse String.IsNullOrEmpty(manager.elrolor_pswd) Then
            tBoxElrolorPass.Text = String.Empty
        Else
            tBoxElrolorPass.Text = Util.DecriptString(DBCommon.StringDBValue(manager, "elrolor_pswd", DBCommon.DBTypeEnum.String))
        End If

        tBoxRussianPostLogin.Text = DBCommon.StringDBValue(manager, "russian_post_login", DBCommon.DBTypeEnum.String)
        'Что-бы при сохранении двойное шифрование не произошло
        tBoxRussianPostPass.Text = If(DBCommon.StringDBValue(manager, "russian_post_password", DBCommon.DBTypeEnum.String) <> String.Empty, Util.DecriptString(DBCommon.StringDBValue(manager, "russian_post_password", DBCommon.DBTypeEnum.String)), DBCommon.StringDBValue(manager, "russian_post_password", DBCommon.DBTypeEnum.String))
        'Что-бы при сохранении двойное шифрование не произошло
        tBoxRussianPostToken.Text = If(DBCommon.StringDBValue(manager, "russian_post_token", DBCommon.DBTypeEnum.String) <> String.Empty, Util.DecriptString(DBCommon.StringDBValue(manager, "russian_post_token", DBCommon.DBTypeEnum.String)), DBCommon.StringDBValue(manager, "russian_post_token", DBCommon.DBTypeEnum.String))

        If Not manager.Isrsit_loginNull Then
            ' A login stored with the rbManager or rbCustomer tag as prefix has its first five
            ' characters dropped and the matching radio button checked, so both tags are expected
            ' to be five characters long; any other login is shown unchanged with neither button
            ' set.
            If manager.rsit_login.StartsWith(CStr(rbManager.Tag)) OrElse manager.rsit_login.StartsWith(CStr(rbCustomer.Tag)) Then
                tbRsitLogin.Text = DirectCast(DBCommon.StringDBValue(manager, "rsit_login", DBCommon.DBTypeEnum.String), String).Substring(5)
                rbManager.Checked = manager.rsit_login.StartsWith(CStr(rbManager.Tag))
                rbCustomer.Checked = manager.rsit_login.StartsWith(CStr(rbCustomer.Tag))
            Else
                tbRsitLogin.Text = DBCommon.StringDBValue(manager, "rsit_login", DBCommon.DBTypeEnum.String)
            End If
        End If

        If manager.Isrsit_passwordNull OrElse String.IsNullOrEmpty(manager.rsit_password) Then
            tbRsitPassword.Text = String.Empty
        Else
            tbRsitPassword.Text = Util.DecriptString(DBCommon.StringDBValue(manager, "rsit_password", DBCommon.DBTypeEnum.String))
        End If

        tbManagerElrolorRegNum.Text = DBCommon.StringDBValue(manager, "elrolor_regnum", DBCommon.DBTypeEnum.String)

        ' The correspondence address is kept as JSON and shown as a one-line summary: an empty
        ' address shows the prompt, and an 80-character one is cut to 65 characters plus "...", 68
        ' in all.
        If Not manager.Iscorresp_address_jsonNull Then
            Dim address = New AddressModel(manager.corresp_address_json)
            Dim addressText = address.полныйАдрес
            If addressText.Length = 0 Then
                addressText = "Введите адрес для направления корреспонденции"
            ElseIf addressText.Length > 65 Then
                addressText = address.полныйАдрес.Substring(0, 65)
                addressText &= "..."
            End If

            linkCorAddress.Text = addressText
        Else
            linkCorAddress.Text = "Введите адрес для направления корреспонденции"
        End If

        ' Загрузка фотографии
        If manager.Isfoto_imageNull Then
            HasPhoto = False
            Me.ResetPhoto()
            Me.ShowBrowsePhotoHint()
        Else
            HasPhoto = True
            ' The stream is left open, as Image.FromStream requires for the life of the image.
            Dim stream As New System.IO.MemoryStream(manager.foto_image)

            pbManagerPhoto.Image = System.Drawing.Image.FromStream(stream)

            Me.ShowResetPhotoHint()
        End If

        'Загрука изображения подписи
        If manager.Issign_imageNull Then
            HasSignature = False
        Else
            HasSignature = True
            Dim stream As New System.IO.MemoryStream(manager.sign_image)

            pbManagerSign.Image = System.Drawing.Image.FromStream(stream)
        End If

        ' The signature link text follows HasSignature, which both branches above have just set.
        Me.UpdateSignatureLinkText(HasSignature)

        ' Адрес для документов и печатей
        cmbDefaultAddress.SelectedIndex = DBCommon.IntDBValue(manager, "default_post_address", 0)

        Me.LoadHeaders()

        Me.LoadReceptionTimes(manager)
    End Sub

    ''' <summary>
    ''' Shows the reception start and end times in both the pickers and the text boxes;
    ''' ValidateTimeRange later checks the text boxes.
    ''' </summary>
    Private Sub LoadReceptionTimes(ReceptionTime As ManagerDS.ManagerRow)

        ' A null time or one whose short form is "00:00" is treated as unset and replaced by
        ' 10:00; for the end time the default is 18:00.
        If ReceptionTime.Isreception_time_beginNull OrElse ReceptionTime.reception_time_begin.ToShortTimeString.Equals("00:00") Then

            dtpReceptionTimeBegin.Format = DateTimePickerFormat.Custom
            ' "HH:mm tt" is a 24-hour time followed by the AM/PM designator.
            dtpReceptionTimeBegin.CustomFormat = "HH:mm tt"
            dtpReceptionTimeBegin.Text = "10:00"
            tbReceptionTimeBegin.Text = "10:00"

        Else

            dtpReceptionTimeBegin.Text = Format(ReceptionTime.reception_time_begin, "HH:mm tt")
            tbReceptionTimeBegin.Text = Format(ReceptionTime.reception_time_begin, "HH:mm tt")

        End If

        If ReceptionTime.Isreception_time_endNull OrElse ReceptionTime.reception_time_end.ToShortTimeString.Equals("00:00") Then

            dtpReceptionTimeEnd.Format = DateTimePickerFormat.Custom
            dtpReceptionTimeEnd.CustomFormat = "HH:mm tt"
            dtpReceptionTimeEnd.Text = "18:00"
            tbReceptionTimeEnd.Text = "18:00"

        Else

            dtpReceptionTimeEnd.Text = Format(ReceptionTime.reception_time_end, "HH:mm tt")
            tbReceptionTimeEnd.Text = Format(ReceptionTime.reception_time_end, "HH:mm tt")

        End If

    End Sub

    ' загрузка шапок в combobox
    Private Sub LoadHeaders()
        ' The combo box lists every header document, while HeaderData holds the header row linked
        ' to this manager, if any.
        DocumentData = BO.DocumentBO.GetHeaders
        HeaderData = BO.HeaderBO.GetByID(ManagerId)
        ' Items are cleared before binding because a data-bound combo box cannot have items added
        ' directly.
        cmbHeaders.Items.Clear()
        cmbHeaders.DataSource = DocumentData.Document
        cmbHeaders.ValueMember = "document_id"
        cmbHeaders.DisplayMember = "name"

        If HeaderData.Header.Count > 0 Then
            ' Preselects the header stored for this manager; with no header row the combo box
            ' keeps its default selection.
            cmbHeaders.SelectedValue = HeaderData.Header.Item(0).document_id
            btnResetLogo.Enabled = Not HeaderData.Header(0).dont_use_logo

            If Not HeaderData.Header(0).IslogoNull Then
                ' The logo file name is resolved inside the temp folder, where the loaded logo is
                ' expected to be.
                LogoPath = System.IO.Path.Combine(Settings.Instance.TempFolder, HeaderData.Header(0).logo)
            Else
                btnResetLogo.Enabled = False
            End If

            ' This last assignment decides the reset button state from LogoPath, whatever the
            ' lines above set.
            btnResetLogo.Enabled = (LogoPath <> String.Empty)
        End If
    End Sub

    ''' <summary>
    ''' Collects every field check in one ValidationContext, which marks faulty controls through the
    ''' ttValidation tooltip, and returns True only if all checks pass.
    ''' </summary>
    Private Function ValidateAllFields() As Boolean

        Dim vc As New Validation.ValidationContext(ttValidation)

        vc.ValidateRequired(tbLastName, -1, False)
        vc.ValidateRequired(tbFirstName, -1, False)
        vc.ValidateRequired(tbLegalIndex, -1, False)
        vc.ValidateRequired(tbLegalCity, -1, False)
        vc.ValidateRequired(tbMemberOf, -1, False)
        vc.ValidateRequired(tbMemberNo, -1, False)
        vc.ValidateRequired(tbManagerElrolorRegNum, -1, False)
        ' Postal codes must be exactly six digits, e.g. "123456"; the home code is checked by
        ' pattern only, not as required.
        vc.ValidateRegEx(tbLegalIndex, "^\d{6}$", "Введенное значение не является индексом")
        vc.ValidateRegEx(tbHomeIndex, "^\d{6}$", "Введенное значение не является индексом")

        ' The scale factor is checked only while the parameters tab is usable.
        If tabParams.Enabled Then
            If cmbScaleFactors.Enabled Then
                vc.ValidateRequired(cmbScaleFactors, -1, False)
                ' The pattern admits two or three digits with an optional percent sign, so "5%"
                ' fails here while "600%" passes and is rejected by the range test below.
                vc.ValidateRegEx(cmbScaleFactors, "^\d{2,3}%?$", "Введенное значение должно быть целым числом в интервале от 10 до 500")

                Try
                    ' Parse failures are caught and reported with the same range message, so a bad
                    ' value only marks the field instead of throwing.
                    Dim percentValue As Int64 = Int64.Parse(cmbScaleFactors.Text.Replace("%", ""))

                    If percentValue > 500 OrElse percentValue < 10 Then
                        vc.MarkError(cmbScaleFactors, "Введенное значение должно быть целым числом в интервале от 10 до 500")
                    End If
                Catch ex As Exception
                    vc.MarkError(cmbScaleFactors, "Введенное значение должно быть целым числом в интервале от 10 до 500")
                End Try

            Else
                ' A disabled scale box is reset to 100% and counted as valid.
                cmbScaleFactors.Text = "100%"
                vc.MarkValid(cmbScaleFactors)
            End If
        End If

        vc.ValidateRequired(tbInn, -1, False)
        vc.ValidateINN(tbInn)

        vc.ValidateSNILS(tbSnils)

        ' The SRO INN and OGRN are format-checked but not required.
        vc.ValidateINN(tbSROInn)
        vc.ValidateOGRN(tbSROOgrn)

        vc.ValidateTimeRange(tbReceptionTimeBegin, tbReceptionTimeEnd,
                                    "Начальное время должно быть не больше чем конечное.",
                                    "Конечное время должно быть не меньше чем начальное.")

        Return vc.Validated
    End Function

    ''' <summary>
    ''' Recomputes the OK button state whenever any of the listed fields changes.
    ''' </summary>
    Private Sub RefreshOkButton(ByVal sender As System.Object, ByVal e As System.EventArgs) _
         Handles cmbScaleFactors.TextChanged, tbHomeIndex.TextChanged, linkSROAddress.TextChanged _
              , tbSROInn.TextChanged, tbSROOgrn.TextChanged, tbInn.TextChanged, tbSnils.TextChanged _
              , tbMemberNo.TextChanged, tbLegalCity.TextChanged, tbLegalIndex.TextChanged _
              , tbManagerElrolorRegNum.TextChanged, tbMemberOf.TextChanged
        btnOk.Enabled = ValidateAllFields()
    End Sub

    ''' <summary>
    ''' Enables the declension link only when both last and first names contain non-blank text, then
    ''' refreshes the OK button.
    ''' </summary>
    Private Sub OnNameTextChanged(ByVal sender As TextBox, ByVal e As System.EventArgs)
        Dim txt As TextBox = sender
        StringUtils.ClearControlCharInString(txt.Text)

        If String.IsNullOrWhiteSpace(tbLastName.Text) OrElse String.IsNullOrWhiteSpace(tbFirstName.Text) Then
            lnkNameDeclension.Enabled = False
        Else
            lnkNameDeclension.Enabled = True
        End If

        btnOk.Enabled = ValidateAllFields()
    End Sub

    Private Function IsLimitedAccess() As Boolean
        ' Access levels 0 and 1 count as limited.
        Return WorkspaceState.AccessLevel <= 1
    End Function


    ''' <summary>
    ''' Compares the stored name and gender with the text boxes, and the declension link's
    ''' nominative forms and gender with the same boxes. With no declension ID on the row or the
    ''' link it returns True. Since AndAlso binds tighter than OrElse, the condition below reads as:
    ''' link not matching, or a pending declension while the row differs from the boxes. When that
    ''' holds it returns False, except that a row with a stored ID and an empty link returns whether
    ''' the row still matches the boxes.
    ''' </summary>
    Private Function IsNameDeclensionUnchanged() As Boolean

        Dim manager = Me.ManagerPropsRow

        ' True when the stored last, first and middle names and the gender all equal what is on
        ' the form.
        Dim baseFIOIsChanged = (manager.lastname = tbLastName.Text AndAlso
                                manager.firstname = tbFirstName.Text AndAlso
                                manager.middlename = tbMiddleName.Text AndAlso
                                manager.sex = (cmbManagerGender.Text = "Мужской"))

        ' True only when the link holds a declension whose nominative name and gender equal the
        ' form.
        Dim declensionFIOIsChanged = lnkNameDeclension.DeclensionId <> Guid.Empty AndAlso
                    lnkNameDeclension.DeclensionInfo.Nominative.Lastname = tbLastName.Text AndAlso
                    lnkNameDeclension.DeclensionInfo.Nominative.Firstname = tbFirstName.Text AndAlso
                    lnkNameDeclension.DeclensionInfo.Nominative.Middlename = tbMiddleName.Text AndAlso
                    lnkNameDeclension.IsWomen = (cmbManagerGender.Text <> "Мужской")

        Dim managerHasDeclensionId = Not manager.Isdeclension_idNull OrElse Not lnkNameDeclension.DeclensionId = Guid.Empty

        If managerHasDeclensionId Then
            If Not declensionFIOIsChanged OrElse
                    DeclensionPending AndAlso Not baseFIOIsChanged Then
                If Not manager.Isdeclension_idNull AndAlso lnkNameDeclension.DeclensionId = Guid.Empty Then
                    Return baseFIOIsChanged
                Else
                    Return False
                End If

            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Shows a two-button prompt asking the user to check the name declension and returns the
    ''' button chosen; the result is read before the Using block disposes the form.
    ''' </summary>
    Private Function ShowNameChangeDialog() As CustomButtonResult


        Dim buttonResult As CustomButtonResult

        Dim sysIcon = WinAPIWrapper.GetSystemIcon(MessageBoxIcon.Information)

        Dim msgText = "Вы внесли изменения в ФИО арбитражного управляющего." & Environment.NewLine &
                                     "Проверьте корректность склонения его фамилии, имени и отчества."

        Using customMessageBox = New FormMessageCustomButtons(msgText, Application.ProductName,
                                                              "Проверить склонение ФИО управляющего", "ОК", "",
                                                              sysIcon, 450, False)

            customMessageBox.ShowDialog(Me)

            buttonResult = customMessageBox.CustomButtonResult

        End Using

        Return buttonResult

    End Function

End Class
End Namespace
