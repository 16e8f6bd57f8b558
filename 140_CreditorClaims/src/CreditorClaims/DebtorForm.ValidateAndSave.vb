' Loads one debtor record into this properties dialog, keeps the OK button in step with
' validation, and saves on OK. LoadDebtor2 replaces _debtorDataSet with a fresh fetch by _debtorId
' and copies the first Deptor row into both the organisation and the citizen sets of controls.
' ValidateForm, IsNameDeclensionCurrent and the save path later read that same dataset, directly
' or through DebtorRow. RefreshPhysicalState handles edits to most fields and re-runs
' ValidateForm, so OK is enabled only while the input passes. The OK handler checks the update
' permission and may prompt for a name-declension review before calling the parameterless
' SaveDebtor.
Imports System.Runtime.InteropServices
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Common.Validation
Imports OBVEVO.UIBase
Imports Microsoft.VisualBasic.DateAndTime
Imports OBVEVO.Data.DataManager
Imports GARTARO.Common.CS
Imports GARTARO.Data.CS.LivingWage.Model
Imports GARTARO.UserPermission
Imports OBVEVO.WebForms.Interfaces.BrowsersExternal.Debtors
Imports GARTARO.Data.CS.CustomMessageBox

Namespace CreditorClaims
Partial Public Class DebtorForm
    Inherits Form
    Implements IExternalDebtor

#Region " Variables "
#End Region

    ''' <summary>
    ''' Only row 0 of the Deptor table is shown. Every column is read through DBCommon helpers, so
    ''' each control gets text from the helper rather than from the typed property.
    ''' </summary>
    Private Sub LoadDebtor2()
        _debtorDataSet = BO.DeptorBO.GetById(_debtorId)
        With _debtorDataSet.Deptor.Item(0)
            With _debtorDataSet.Deptor

                ' _flagSecond selects the citizen wording for the title. The same flag makes
                ' ValidateForm check the citizen fields instead of the organisation fields.
                If _flagSecond Then
                    Text = "Свойства гражданина — " & .Item(0).name
                Else
                    Text = "Свойства предприятия — " & .Item(0).name
                End If

                txtFullName.Text = DBCommon.StringDBValue(.Item(0), "fullname", DBCommon.DBTypeEnum.String)
                txtName.Text = DBCommon.StringDBValue(.Item(0), "name", DBCommon.DBTypeEnum.String)
                ' A builder record cannot change its category here. ValidateForm separately
                ' rejects typing "застройщик" for a record that is not a builder.
                cmbCategory.Enabled = Not BO.DeptorBO.IsBuilder(DebtorRow)
                cmbCategory.Text = DBCommon.StringDBValue(.Item(0), "category", DBCommon.DBTypeEnum.String)
                txtINN.Text = DBCommon.StringDBValue(.Item(0), "inn", DBCommon.DBTypeEnum.String)
                txtKPP.Text = DBCommon.StringDBValue(.Item(0), "kpp", DBCommon.DBTypeEnum.String)
                txtRegFSS.Text = DBCommon.StringDBValue(.Item(0), "fss_reg", DBCommon.DBTypeEnum.String)
                txtRegPFR.Text = DBCommon.StringDBValue(.Item(0), "pfr_reg", DBCommon.DBTypeEnum.String)

                ' A manager_type of 2 selects the legal-entity option, and any other value selects
                ' the individual option. Setting Checked raises CheckedChanged, which rearranges
                ' the manager fields through ApplyManagerLayout.
                If DBCommon.IntDBValue(.Item(0), "manager_type", 0) = 2 Then
                    rbTypeUrlico.Checked = True
                Else
                    rbTypeFizlico.Checked = True
                End If
                ctlPhonePicker.PhoneCode = DBCommon.StringDBValue(.Item(0), "phone_code", DBCommon.DBTypeEnum.String)
                ctlPhonePicker.Phone = DBCommon.StringDBValue(.Item(0), "phone", DBCommon.DBTypeEnum.String)
                ctlPhonePicker.Fax = DBCommon.StringDBValue(.Item(0), "fax", DBCommon.DBTypeEnum.String)
                ctlPhonePicker.CellPhone = DBCommon.StringDBValue(.Item(0), "celphone", DBCommon.DBTypeEnum.String)
                ctlPhonePicker.Email = DBCommon.StringDBValue(.Item(0), "email", DBCommon.DBTypeEnum.String)
                txtIndex.Text = DBCommon.StringDBValue(.Item(0), "post_index", DBCommon.DBTypeEnum.String)

                ' The region is resolved in three steps. First the numeric id_region is used when
                ' the helper knows that code. Next the stored region1 name is matched to a code.
                ' Otherwise the name is kept as free text. Selected values are compared as
                ' two-digit strings, so an id of 7 is formatted as "07".
                If Not .Item(0).Isid_regionNull AndAlso Not String.IsNullOrEmpty(RegionAddressHelper.RegionByCode(.Item(0).id_region)) Then
                    'Регион по ID
                    cmbRegion.DropDownStyle = ComboBoxStyle.DropDownList
                    cmbRegion.SelectedValue = String.Format("{0:00}", .Item(0).id_region)
                Else
                    ' The combo is made editable first so the free-text fallback can be shown. It
                    ' is switched back to a fixed list when the name does map to a code.
                    cmbRegion.DropDownStyle = ComboBoxStyle.DropDown
                    Dim dbCode As String = RegionAddressHelper.CodeByRegion(DBCommon.StringDBValue(.Item(0), "region1", DBCommon.DBTypeEnum.String), False)
                    'Регион по наименованию
                    If Not String.IsNullOrEmpty(dbCode) Then
                        cmbRegion.DropDownStyle = ComboBoxStyle.DropDownList
                        ' dbCode is a string, so the "00" numeric format does not apply to it, and
                        ' the value is used exactly as CodeByRegion returned it.
                        cmbRegion.SelectedValue = String.Format("{0:00}", dbCode)
                    Else
                        'Своё значение
                        cmbRegion.SelectedValue = DBCommon.StringDBValue(.Item(0), "region1", DBCommon.DBTypeEnum.String)
                        ' The stored name normally matches no list value, so Text is what puts it
                        ' into the editable box.
                        cmbRegion.Text = DBCommon.StringDBValue(.Item(0), "region1", DBCommon.DBTypeEnum.String)
                    End If
                End If

                txtCity.Text = DBCommon.StringDBValue(.Item(0), "city", DBCommon.DBTypeEnum.String)
                txtAddress.Text = DBCommon.StringDBValue(.Item(0), "a_address", DBCommon.DBTypeEnum.String)
                txtIndex2.Text = DBCommon.StringDBValue(.Item(0), "post_index2", DBCommon.DBTypeEnum.String)
                ' The actual-address region follows the same three steps, using id_region_fact and
                ' region2.
                If Not .Item(0).Isid_region_factNull AndAlso Not String.IsNullOrEmpty(RegionAddressHelper.RegionByCode(.Item(0).id_region_fact)) Then
                    'Регион по ID
                    cmbRegion2.DropDownStyle = ComboBoxStyle.DropDownList
                    cmbRegion2.SelectedValue = String.Format("{0:00}", .Item(0).id_region_fact)
                Else
                    cmbRegion2.DropDownStyle = ComboBoxStyle.DropDown
                    Dim dbCode As String = RegionAddressHelper.CodeByRegion(DBCommon.StringDBValue(.Item(0), "region2", DBCommon.DBTypeEnum.String), False)
                    'Регион по наименованию
                    If Not String.IsNullOrEmpty(dbCode) Then
                        cmbRegion2.DropDownStyle = ComboBoxStyle.DropDownList
                        cmbRegion2.SelectedValue = String.Format("{0:00}", dbCode)
                    Else
                        'Своё значение
                        cmbRegion2.SelectedValue = DBCommon.StringDBValue(.Item(0), "region2", DBCommon.DBTypeEnum.String)
                        cmbRegion2.Text = DBCommon.StringDBValue(.Item(0), "region2", DBCommon.DBTypeEnum.String)
                    End If
                End If
                txtCity2.Text = DBCommon.StringDBValue(.Item(0), "city2", DBCommon.DBTypeEnum.String)
                txtAddress2.Text = DBCommon.StringDBValue(.Item(0), "a_address2", DBCommon.DBTypeEnum.String)

                txtOgrn.Text = DBCommon.StringDBValue(.Item(0), "ogrn", DBCommon.DBTypeEnum.String)
                txtOkved.Text = DBCommon.StringDBValue(.Item(0), "okved", DBCommon.DBTypeEnum.String)
                txtOkpo.Text = DBCommon.StringDBValue(.Item(0), "okpo", DBCommon.DBTypeEnum.String)
                txtManagerFirstName.Text = DBCommon.StringDBValue(.Item(0), "manager_firstname", DBCommon.DBTypeEnum.String)
                txtManagerLastName.Text = DBCommon.StringDBValue(.Item(0), "manager_lastname", DBCommon.DBTypeEnum.String)
                txtManagerMiddleName.Text = DBCommon.StringDBValue(.Item(0), "manager_middlename", DBCommon.DBTypeEnum.String)
                txtEmployer.Text = DBCommon.StringDBValue(.Item(0), "employer", DBCommon.DBTypeEnum.Integer)
                txtActivity.Text = DBCommon.StringDBValue(.Item(0), "activity", DBCommon.DBTypeEnum.String)

                If Not .Item(0).Isifns_idNull Then
                    ' The IFNS link shows the contact's last name, and its Tag keeps contact_id
                    ' for later use. The contact is fetched once for each of the two values.
                    linkIFNS.txtText.Text = BO.ContactBO.GetById(.Item(0).ifns_id, Nothing).Contact.Item(0).lastname
                    linkIFNS.Tag = BO.ContactBO.GetById(.Item(0).ifns_id, Nothing).Contact.Item(0).contact_id
                End If

                txtEGRULExclusionNumber.Text = DBCommon.StringDBValue(.Item(0), "egrulexclusionnumber", DBCommon.DBTypeEnum.String)
                ' A null exclusion date and Util.MinDate both count as no date, so the mask is
                ' left empty rather than showing the minimum date.
                If .Item(0).IsegrulexclusiondateNull OrElse .Item(0).egrulexclusiondate = Util.MinDate Then
                    mtbEGRULExclusionDate.Text = ""
                Else
                    mtbEGRULExclusionDate.Text = Util.GetDate(DBCommon.DateDBValue(.Item(0), "egrulexclusiondate"), Util.DateFormat.ShortDate)
                End If
                If .Item(0).IssecuritylevelNull Then
                    ' A null security level falls back to the first item in the list.
                    cbSecurityLevels.SelectedIndex = 0
                Else
                    cbSecurityLevels.SelectedItem = DBCommon.SecurityLevel(.Item(0).securitylevel)
                End If

                If .Item(0).IsterritoryfactorNull Then
                    ' A missing territory factor is written back into the row as 1.0, so the
                    ' dataset itself changes, not only the text box.
                    SetDefaultTerritoryFactor(.Item(0))
                Else
                    txtTerritoryFactor.Text = DBCommon.StringDBValue(.Item(0), "territoryfactor", DBCommon.DBTypeEnum.Double)
                End If

                mtbPhysicalDateBirth.Text = DBCommon.StringDBValue(.Item(0), "date_birth", DBCommon.DBTypeEnum.Date)

                ' PassportDate stays Nothing when the column is null, so GivenDate carries no date
                ' instead of a default date.
                Dim PassportDate As DateTime? = Nothing
                If Not .Item(0).Ispassport_dateNull Then
                    PassportDate = .Item(0).passport_date
                End If

                Dim passportRow = .Item(0)
                Dim PI As New OBVEVO.Domain.PassportDocument.PassportInfo() With {.Serial = DBCommon.StringDBValue(passportRow, "passport_series", DBCommon.DBTypeEnum.String),
                                      .Number = DBCommon.StringDBValue(passportRow, "passport_number", DBCommon.DBTypeEnum.String),
                                      .GivenCode = DBCommon.StringDBValue(passportRow, "passport_code", DBCommon.DBTypeEnum.String),
                                      .GivenBy = DBCommon.StringDBValue(passportRow, "passport_given", DBCommon.DBTypeEnum.String),
                                      .GivenDate = PassportDate}
                lnkPassport.Passport = PI

                tbPhysicalFirstName.Text = DBCommon.StringDBValue(.Item(0), "first_name", DBCommon.DBTypeEnum.String)
                ' The citizen INN and OGRN boxes mirror the organisation boxes, because both
                ' layouts are filled from the same inn and ogrn columns.
                tbPhysicalINN.Text = txtINN.Text
                tbPhysicalLastName.Text = DBCommon.StringDBValue(.Item(0), "last_name", DBCommon.DBTypeEnum.String)
                tbPhysicalMiddlename.Text = DBCommon.StringDBValue(.Item(0), "middle_name", DBCommon.DBTypeEnum.String)
                tbPhysicalOGRN.Text = txtOgrn.Text
                tbPhysicalPlaceBirth.Text = DBCommon.StringDBValue(.Item(0), "place_birth", DBCommon.DBTypeEnum.String)
                mtbPhysicalSNILS.Text = DBCommon.StringDBValue(.Item(0), "snils", DBCommon.DBTypeEnum.String)
                ' These flags arrive as strings and become Boolean through implicit conversion on
                ' assignment to Checked.
                rbPhysicalMan.Checked = DBCommon.StringDBValue(.Item(0), "sex", DBCommon.DBTypeEnum.String)
                rbIsEmployable.Checked = DBCommon.StringDBValue(.Item(0), "is_employable", DBCommon.DBTypeEnum.String)
                rbIsPensioner.Checked = DBCommon.StringDBValue(.Item(0), "is_pensioner", DBCommon.DBTypeEnum.String)
                mtbDeathDate.Text = DBCommon.StringDBValue(.Item(0), "date_death", DBCommon.DBTypeEnum.Date)
                txtDeceasedInfoNumber.Text = DBCommon.StringDBValue(.Item(0), "deceased_info_number", DBCommon.DBTypeEnum.String)
                txtDeceasedInfoSeries.Text = DBCommon.StringDBValue(.Item(0), "deceased_info_series", DBCommon.DBTypeEnum.String)
                mtbDeceasedInfoGivenDate.Text = DBCommon.StringDBValue(.Item(0), "deceased_info_given_date", DBCommon.DBTypeEnum.Date)
                cbDeregistered.Checked = DBCommon.StringDBValue(.Item(0), "deregistred", DBCommon.DBTypeEnum.String)

                ' Living-wage payment receiver data is filled from the same row into
                ' _paymentReceiverInfo. FillPreviousFios then fills the previous-name panels from
                ' it.
                MassiveLivingWageRepaymentHelper.FillReceiverData(_paymentReceiverInfo, .Item(0))

                FillPreviousFios(.Item(0))
            End With
        End With
    End Sub

    ''' <summary>
    ''' Called only when the territoryfactor column is null. It stores 1.0 in the row and shows the
    ''' same value.
    ''' </summary>
    Private Sub SetDefaultTerritoryFactor(dsRow As DeptorDS.DeptorRow)
        dsRow.territoryfactor = 1.0
        txtTerritoryFactor.Text = dsRow.territoryfactor.ToString
    End Sub

    ''' <summary>
    ''' Each ValidationContext call marks its control through tipValidation, and vp.Validated is
    ''' returned for RefreshPhysicalState to drive btnOk. The fields checked depend on _flagSecond.
    ''' The postal index, previous-name panels and second index are checked in both cases.
    ''' </summary>
    Private Function ValidateForm() As Boolean
        Dim vp As ValidationContext
        vp = New ValidationContext(tipValidation)
        If Not _flagSecond Then

            vp.ValidateRequired(txtName, -1, False)
            vp.ValidateRequired(txtFullName, -1, False)
            vp.ValidateRequired(txtINN, -1, False)

            ' The number of employees must be an integer from 0 to Short.MaxValue (32767).
            vp.ValidateInteger(txtEmployer, 0, Short.MaxValue)

            vp.ValidateOGRN(txtOgrn)
            ' The OKPO code must be 8 to 10 digits only. For example, "12345678" passes and
            ' "1234567" fails.
            vp.ValidateRegEx(txtOkpo, "^\d{8,10}$", "Введенное значение не является ОКПО")
            vp.ValidateINN(txtINN)

            vp.ValidateDate(mtbEGRULExclusionDate, True)

            ' The territory factor must be present and parse as a non-negative double.
            vp.ValidateRequired(txtTerritoryFactor, -1, False)
            vp.ValidateDouble(txtTerritoryFactor, 0, Double.MaxValue)

            ' DebtorRow reads the dataset, so this check runs only after a load. A true condition
            ' flags the combo with the message. For example, with _flagFirst unset, a record that
            ' is not a builder and the text "застройщик" is rejected.
            If Not _debtorDataSet Is Nothing Then
                vp.ValidateIf(cmbCategory, Not _flagFirst AndAlso Not BO.DeptorBO.IsBuilder(DebtorRow) AndAlso cmbCategory.Text = "застройщик", "Для изменения категории на 'застройщик', воспользуйтесь соответствующей командой на панели инструментов раздела предприятий")
            End If
        Else
            vp.ValidateRequired(tbPhysicalLastName, -1, False)
            vp.ValidateRequired(tbPhysicalFirstName, -1, False)
            ' Middle name and place of birth are optional. They are marked valid without any
            ' check.
            vp.MarkValid(tbPhysicalMiddlename)
            vp.ValidateRequired(tbPhysicalINN, -1, True)

            vp.ValidateINN(tbPhysicalINN)
            vp.ValidateSNILS(mtbPhysicalSNILS)
            vp.ValidateOGRN(tbPhysicalOGRN)
            vp.MarkValid(tbPhysicalPlaceBirth)
            vp.ValidateDate(mtbPhysicalDateBirth, True)


            ' An empty date mask renders as "  .  ." rather than blank, so both forms count as
            ' empty. In that case ValidateIf is given a False condition, which leaves this date
            ' optional.
            If Not String.IsNullOrWhiteSpace(mtbBirthDate1.Text) AndAlso
                    mtbBirthDate1.Text <> "  .  ." Then
                vp.ValidateDate(mtbBirthDate1, True)
            Else
                vp.ValidateIf(mtbBirthDate1, False, "Валидно")
            End If
        End If

        ' The postal index must be exactly six digits. For example, "123456" passes and "12345"
        ' fails.
        vp.ValidateRegEx(txtIndex, "^\d{6}$", "Введенное значение не является почтовым индексом")

        ' Each of the five previous-name panels adds its own checks to the same context.
        For Each c As PreviousFioPanel In {ctlPreviousFIO1, ctlPreviousFIO2, ctlPreviousFIO3, ctlPreviousFIO4, ctlPreviousFIO5}
            c.ValidateFields(vp)
        Next

        ' When chbCopy is ticked, the second postal index is not checked.
        If Not chbCopy.Checked Then
            vp.ValidateRegEx(txtIndex2, "^\d{6}$", "Введенное значение не является почтовым индексом")
        End If
        Return vp.Validated
    End Function

    Private Sub RefreshPhysicalState(sender As Object, e As EventArgs) Handles _
        ctlPreviousFIO5.FIOChanged, ctlPreviousFIO4.FIOChanged, ctlPreviousFIO3.FIOChanged,
        ctlPreviousFIO2.FIOChanged, ctlPreviousFIO1.FIOChanged, mtbPhysicalSNILS.TextChanged,
        tbPhysicalPlaceBirth.TextChanged, mtbPhysicalDateBirth.TextChanged, tbPhysicalOGRN.TextChanged,
        tbPhysicalINN.TextChanged, tbPhysicalFirstName.TextChanged, tbPhysicalMiddlename.TextChanged,
        tbPhysicalLastName.TextChanged, mtbBirthDate1.TextChanged, txtAddress.TextChanged,
        txtCity.TextChanged, txtIndex.TextChanged, txtAddress2.TextChanged, txtCity2.TextChanged,
        cmbRegion2.TextChanged, txtIndex2.TextChanged, txtTerritoryFactor.TextChanged,
        mtbEGRULExclusionDate.TextChanged, txtFullName.TextChanged, txtOkpo.TextChanged,
        txtOgrn.TextChanged, txtActivity.TextChanged, txtINN.TextChanged, txtName.TextChanged,
        txtEmployer.TextChanged, cmbCategory.TextChanged, rbTypeFizlico.Click,
        txtManagerLastName.TextChanged, txtManagerFirstName.TextChanged, rbTypeUrlico.Click

        ' For citizens, the declension link is enabled only when both the last name and first name
        ' are non-blank. For organisations it is always enabled.
        If _flagSecond Then
            If ((String.IsNullOrWhiteSpace(tbPhysicalLastName.Text)) OrElse
                (String.IsNullOrWhiteSpace(tbPhysicalFirstName.Text))) Then
                lnkNameDeclension.Enabled = False
            Else
                lnkNameDeclension.Enabled = True
            End If
        Else
            lnkNameDeclension.Enabled = True
        End If

        ' ValidateText is Nothing when the mask text does not convert to a date, so CDate runs
        ' only on a parsable date. Men aged 65 and over and women aged 63 and over get the
        ' pensioner box ticked, and the box is never cleared here. For example, for a woman born
        ' 15.03.1962, on 20.03.2025 the code computes 63 and ticks it.
        If _flagFirst AndAlso Not mtbPhysicalDateBirth.ValidateText Is Nothing Then
            ' DateDiff with DateInterval.Year counts calendar year boundaries, not full years. For
            ' a birth date of 31.12.1960, on 01.01.2025 it gives 65 although the person is still
            ' 64, so one year is taken off while this year's birthday has not yet come.
            Dim dBirth As Date = CDate(mtbPhysicalDateBirth.Text)
            Dim iYears As Long = DateDiff(DateInterval.Year, dBirth, Date.Today)
            If dBirth.AddYears(CInt(iYears)) > Date.Today Then iYears -= 1
            If (rbPhysicalMan.Checked AndAlso iYears >= 65) _
                    OrElse (rbPhysicalWoman.Checked AndAlso iYears >= 63) Then
                rbIsPensioner.Checked = True
            End If
        End If
        ' Re-running validation on every handled change keeps OK disabled while any checked field
        ' fails.
        btnOk.Enabled = ValidateForm()
    End Sub

    ''' <summary>
    ''' For an individual manager, the last and middle name fields are shown and the first-name box
    ''' is stacked 6 px below the last name. Otherwise those fields are hidden and the first-name
    ''' box moves into the last-name slot, relabelled "Название:". Labels sit 3 px lower to line up
    ''' with the box text.
    ''' </summary>
    Private Sub ApplyManagerLayout(sender As Object, e As EventArgs) Handles rbTypeFizlico.CheckedChanged, rbTypeUrlico.CheckedChanged
        If (rbTypeFizlico.Checked) Then
            Label11.Visible = True
            txtManagerLastName.Visible = True
            Label5.Text = "Имя:"
            txtManagerFirstName.Top = txtManagerLastName.Top + txtManagerLastName.Height + 6
            Label5.Top = txtManagerFirstName.Top + 3
            Label12.Visible = True
            txtManagerMiddleName.Visible = True
            Exit Sub
        Else
            Label11.Visible = False
            txtManagerLastName.Visible = False
            Label5.Text = "Название:"
            txtManagerFirstName.Top = txtManagerLastName.Top
            Label5.Top = txtManagerLastName.Top + 3
            Label12.Visible = False
            txtManagerMiddleName.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Returns False when saving should first prompt for a declension review. With no stored and no
    ''' attached declension, it returns True. Example: the row has declension_id, the link has none,
    ''' and the last name was edited; IsNamesChanged is False, so the result is False and the prompt
    ''' appears. Without the edit, the result is True.
    ''' </summary>
    Private Function IsNameDeclensionCurrent() As Boolean

        Dim dsRow As DeptorDS.DeptorRow = DebtorRow

        ' True when the on-screen last, first and middle names and sex all equal the stored row,
        ' that is, when none of them were edited.
        Dim IsNamesChanged As Boolean = dsRow.last_name = tbPhysicalLastName.Text AndAlso dsRow.first_name = tbPhysicalFirstName.Text AndAlso dsRow.middle_name = tbPhysicalMiddlename.Text AndAlso dsRow.sex = rbPhysicalMan.Checked
        ' True only when a declension is attached and its nominative names and gender match what
        ' is on screen now.
        Dim IsDeclensionChanged As Boolean =
            Not (lnkNameDeclension.DeclensionId = Guid.Empty) AndAlso
            (lnkNameDeclension.DeclensionInfo.Nominative.Lastname = tbPhysicalLastName.Text AndAlso
                lnkNameDeclension.DeclensionInfo.Nominative.Firstname = tbPhysicalFirstName.Text AndAlso
                lnkNameDeclension.DeclensionInfo.Nominative.Middlename = tbPhysicalMiddlename.Text AndAlso
                lnkNameDeclension.IsWomen = rbPhysicalWoman.Checked)
        If Not dsRow.Isdeclension_idNull OrElse Not (lnkNameDeclension.DeclensionId = Guid.Empty) Then
            If Not IsDeclensionChanged OrElse (_flagFourth AndAlso Not IsNamesChanged) Then
                ' A stored declension with nothing attached in the link prompts only when the
                ' names differ from the row.
                If (Not dsRow.Isdeclension_idNull AndAlso lnkNameDeclension.DeclensionId = Guid.Empty) Then
                    Return IsNamesChanged 'отмена - непустое, утв.
                End If
                Return False
            End If
        End If

        Return True
    End Function

    Private Sub SaveDebtor(sender As Object, e As EventArgs) Handles _
        btnOk.Click

        ' In enterprise mode, a user without the Debtor.Update permission is warned. Resetting
        ' DialogResult to None keeps the dialog open.
        If g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, AMAState.ProjectGroup, AppCommands.Debtor.Update) Then
            Alert.Warning(Me, PermissionChecker.NotEnoughAccessLevel())
            DialogResult = DialogResult.None
            Return
        End If
        If Not IsNameDeclensionCurrent() Then
            Dim icon As Icon = WinAPIWrapper.GetSystemIcon(MessageBoxIcon.Information)

            Dim result As CustomButtonResult

            ' The first custom button opens the declension check. The "ОК" button falls through
            ' and saves.
            Using dialog As New FormMessageCustomButtons("Вы внесли изменения в ФИО должника." & Environment.NewLine & " Проверьте корректность склонения его фамилии, имени и отчества.", Application.ProductName, "Проверить склонение ФИО должника", "ОК", "", icon, 450, False)
                dialog.ShowDialog(Me)
                result = dialog.CustomButtonResult
            End Using
            If result = CustomButtonResult.Button1 Then
                ' After the declension form is opened, _flagFourth is cleared and the close is
                ' cancelled, so the user returns to the dialog and must press OK again.
                UpdateDeclension()
                lnkNameDeclension.OpenDeclensionForm("Склонение ФИО гражданина")
                _flagFourth = False

                DialogResult = DialogResult.None
                Return
            End If
        End If
        ' The parameterless overload does the save. The statistic below reads the first row of
        ' _debtorDataSet afterwards.
        SaveDebtor()

        ' A statistic with the row's INN, OGRN and SNILS is sent only when the deregistered box is
        ' ticked, the procedure is the DeceasedDebtor type, and the box state differs from
        ' _flagThird.
        If cbDeregistered.Checked AndAlso _debtorDataSet.Deptor.Any Then
            If _managerProcedureId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.DeceasedDebtor) Then
                If Not _flagThird = Me.cbDeregistered.Checked Then
                    Dim dsRow As DeptorDS.DeptorRow = _debtorDataSet.Deptor(0)
                    Dim inn As String = dsRow.inn
                    Dim ogrn As String = dsRow.ogrn
                    Dim snils As String = dsRow.snils
                    Interop.Datamart.DMStatisticSender.Instance.SendStatistic(inn, ogrn, snils, Interop.Datamart.DMStatisticSections.SetCheckboxOnRegistrationByDeathReason)
                End If
            End If
        End If

    End Sub
End Class
End Namespace
