' Saves the debtor edited in this form by copying the form's fields into the single row of
' _debtorDataSet and then creating or updating it through DeptorBO. Before writing, it looks for
' other debtors with the same name and INN and asks the user to confirm. Physical persons
' (_flagSecond) and organisations fill different columns; persons also get a living-wage payment
' setup and may get a new contact for a third-party recipient. After the database write, the
' person cache is refreshed and the debtor's file-storage folders are renamed if the name changed.
' If the rename fails, the old name is put back in the dataset and the form. Every failure sets
' DialogResult to None, so the dialog does not close with a result.
Imports System.Web.Script.Serialization
Imports OBVEVO.Domain.Debtor.ReceivingPayments
Imports OBVEVO.Domain.Declension
Imports GARTARO.NameDeclension.Data.Interfaces
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO

Namespace CreditorClaims
Partial Public Class DebtorForm
    Inherits Form

    ''' <summary>
    ''' This runs on every tab change, so switching tabs saves the debtor; a first save stores the
    ''' new id in _debtorId and later runs update instead of create.
    ''' </summary>
    Private Sub SaveDebtor() Handles tabProps.SelectedIndexChanged
        Cursor = Cursors.WaitCursor
        ' The name used for the duplicate check and the folder comparison comes from the form
        ' controls, not from the row.
        Dim debtorName = String.Empty
        If _flagSecond Then
            ' Outer Trim removes only edge spaces: last "Ivanov", empty first, middle "Ivanovich"
            ' gives "Ivanov  Ivanovich" with two inner spaces.
            debtorName = String.Format("{0} {1} {2}", tbPhysicalLastName.Text.Trim, tbPhysicalFirstName.Text.Trim, tbPhysicalMiddlename.Text.Trim)
            debtorName = debtorName.Trim
        Else
            debtorName = txtName.Text.Trim
        End If

        Try
            ' A new debtor is always checked for duplicates; an existing one is checked only when
            ' its name differs from the stored row name.
            If _debtorId = Guid.Empty Then
                ' The last argument is Nothing for a new debtor, whereas the edit branch passes
                ' _debtorId.
                Dim old As DeptorDS = DeptorBO.GetByNameByInnByManager(_caseId, debtorName, txtINN.Text.Trim, Nothing)
                If old.Deptor.Count > 0 Then
                    Dim msg As String = DeptorBO.PrepareMessage(old, debtorName)
                    If Not Alert.YesNo(Me, String.Concat(msg, vbCrLf, "Создать новое предприятие?")) Then
                        ' Exit Sub inside the Try still runs the Finally block, so the cursor is
                        ' restored even when the user declines.
                        DialogResult = Windows.Forms.DialogResult.None
                        Exit Sub
                    End If
                End If
            Else
                If debtorName <> _debtorDataSet.Deptor(0).name Then
                    Dim old As DeptorDS = DeptorBO.GetByNameByInnByManager(_caseId, debtorName, txtINN.Text.Trim, _debtorId)
                    If old.Deptor.Count > 0 Then
                        Dim msg As String = DeptorBO.PrepareMessage(old, debtorName)
                        ' The question names a citizen or an enterprise depending on _flagSecond.
                        If Not Alert.YesNo(Me, String.Concat(msg, vbCrLf, String.Format("Изменить название {0}?", IIf(_flagSecond, "гражданина", "предприятия")))) Then
                            DialogResult = Windows.Forms.DialogResult.None
                            Exit Sub
                        End If
                    End If
                End If
            End If

            ' Picks the first account row that is not deleted and is active or has no is_active
            ' value; it feeds the account columns below.
            Dim act As DeptorAccountDS.DeptorAccountRow = Nothing
            For Each ra As DeptorAccountDS.DeptorAccountRow In UcDebtorAccountsTab1.DebtorAccountDS.DeptorAccount
                ' Deleted rows are skipped first because reading a deleted DataRow's fields throws
                ' DeletedRowInaccessibleException.
                If ra.RowState <> DataRowState.Deleted Then
                    If ra.Isis_activeNull OrElse ra.is_active Then
                        act = ra
                        Exit For
                    End If
                End If
            Next

            ' на самом деле здесь только 1 строка
            Dim r As DeptorDS.DeptorRow = _debtorDataSet.Deptor.Item(0)
            ' The current name parts are kept before the row is overwritten, so they can be
            ' restored if the folder rename fails.
            Dim curName As String = r.name
            Dim curLastName As String = r.last_name
            Dim curFirstName As String = r.first_name
            Dim curMiddleName As String = r.middle_name
            With _debtorDataSet.Deptor
                DBCommon.SetDbValue(r, "phone_code", ctlPhonePicker.PhoneCode)
                DBCommon.SetDbValue(r, "phone", ctlPhonePicker.Phone)
                DBCommon.SetDbValue(r, "fax", ctlPhonePicker.Fax)
                DBCommon.SetDbValue(r, "celphone", ctlPhonePicker.CellPhone)

                DBCommon.SetDbValue(r, "post_index", txtIndex.Text)

                ' Set by name
                DBCommon.SetDbValue(r, "region1", cmbRegion.Text)

                DBCommon.SetDbValue(r, "city", txtCity.Text)
                DBCommon.SetDbValue(r, "a_address", txtAddress.Text)
                ' A region picked from the list supplies its id through SelectedValue; typed text
                ' is looked up instead.
                If cmbRegion.SelectedIndex > -1 Then
                    DBCommon.SetDbValue(r, "id_region", CStr(cmbRegion.SelectedValue), DBCommon.DBTypeEnum.Integer)
                Else
                    '2. Если id не задан вручную - выполняем попытку определить регион по имени
                    r.Setid_regionNull()
                    Dim cd As String = RegionAddressHelper.CodeByRegion(cmbRegion.Text, False)
                    If Not String.IsNullOrEmpty(cd) Then
                        Dim idd As Integer = -1

                        ' Only numeric codes are stored: a code of "77" sets id_region to 77,
                        ' while a non-numeric code leaves it null.
                        If Integer.TryParse(cd, idd) Then
                            DBCommon.SetDbValue(r, "id_region", CStr(idd), DBCommon.DBTypeEnum.Integer)
                        End If
                    End If
                End If

                'Потребовалось для Объединённой притензии
                DBCommon.SetDbValue(r, "post_index2", txtIndex2.Text)
                ' Set by name
                DBCommon.SetDbValue(r, "region2", cmbRegion2.Text)
                DBCommon.SetDbValue(r, "city2", txtCity2.Text)
                DBCommon.SetDbValue(r, "a_address2", txtAddress2.Text)
                ' The second address repeats the same rule for id_region_fact, using cmbRegion2.
                If cmbRegion2.SelectedIndex > -1 Then
                    DBCommon.SetDbValue(r, "id_region_fact", CStr(cmbRegion2.SelectedValue), DBCommon.DBTypeEnum.Integer)
                Else
                    '2. Если id не задан вручную - выполняем попытку определить регион по имени
                    r.Setid_region_factNull()
                    Dim cd As String = RegionAddressHelper.CodeByRegion(cmbRegion2.Text, False)
                    If Not String.IsNullOrEmpty(cd) Then
                        Dim idd As Integer = -1

                        If Integer.TryParse(cd, idd) Then
                            DBCommon.SetDbValue(r, "id_region_fact", CStr(idd), DBCommon.DBTypeEnum.Integer)
                        End If
                    End If
                End If
                '- потребовалось для очтета ОБщей юридической поддержки
                If Not IsNothing(act) Then
                    ' Account number and contact come from the active account chosen above;
                    ' without one both columns are given empty values.
                    DBCommon.SetDbValue(r, "account", act.account)
                    DBCommon.SetDbValue(r, "account_contact_id", Util.FormatGuid(act.account_contact_id), DBCommon.DBTypeEnum.Guid)
                Else
                    DBCommon.SetDbValue(r, "account", "")
                    DBCommon.SetDbValue(r, "account_contact_id", "", DBCommon.DBTypeEnum.Guid)
                End If

                DBCommon.SetDbValue(r, "fss_reg", txtRegFSS.Text.Trim)
                DBCommon.SetDbValue(r, "pfr_reg", txtRegPFR.Text.Trim)

                DBCommon.SetDbValue(r, "okved", txtOkved.Text.Trim)
                DBCommon.SetDbValue(r, "okpo", txtOkpo.Text.Trim)

                ' manager_type is 1 when rbTypeFizlico is checked and 2 otherwise; the person
                ' branch writes the same value again.
                DBCommon.SetDbValue(r, "manager_type", IIf(rbTypeFizlico.Checked, "1", "2"), DBCommon.DBTypeEnum.Integer)
                DBCommon.SetDbValue(r, "manager_middlename", txtManagerMiddleName.Text)
                DBCommon.SetDbValue(r, "employer", txtEmployer.Text, DBCommon.DBTypeEnum.Integer)
                DBCommon.SetDbValue(r, "activity", txtActivity.Text)

                ' Tag must hold a Guid when set, because it is cast with CType before formatting.
                If linkIFNS.Tag Is Nothing Then
                    DBCommon.SetDbValue(r, "ifns_id", "", DBCommon.DBTypeEnum.Guid)
                Else
                    DBCommon.SetDbValue(r, "ifns_id", Util.FormatGuid(CType(linkIFNS.Tag, Guid)), DBCommon.DBTypeEnum.Guid)
                End If

                DBCommon.SetDbValue(r, "egrulexclusionnumber", txtEGRULExclusionNumber.Text.Trim)

                ' ValidateText returns Nothing when the mask text does not parse as the validating
                ' type, and that result is passed through as the date.
                DBCommon.SetDbValue(r, "egrulexclusiondate", mtbEGRULExclusionDate.ValidateText(), DBCommon.DBTypeEnum.Date)

                DBCommon.SetDbValue(r, "territoryfactor", txtTerritoryFactor.Text.Trim, DBCommon.DBTypeEnum.Double)

                Dim sl As DBCommon.SecurityLevels
                ' Any failure to map the selected item, including no selection, falls back to
                ' SecurityLevels.NotSet. The level is then stored as its integer value in text
                ' form.
                Try
                    sl = DBCommon.SecurityLevelByName(CType(cbSecurityLevels.SelectedItem, String))
                Catch
                    sl = DBCommon.SecurityLevels.NotSet
                End Try
                DBCommon.SetDbValue(r, "securitylevel", CInt(sl).ToString, DBCommon.DBTypeEnum.Integer)

                ' The person name and document fields are written for organisations too, from
                ' whatever the person tab holds.
                DBCommon.SetDbValue(r, "first_name", tbPhysicalFirstName.Text)
                DBCommon.SetDbValue(r, "last_name", tbPhysicalLastName.Text)
                DBCommon.SetDbValue(r, "middle_name", tbPhysicalMiddlename.Text)
                ' пол
                DBCommon.SetDbValue(r, "sex", rbPhysicalMan.Checked.ToString, DBCommon.DBTypeEnum.Boolean)
                ' имеет работу
                DBCommon.SetDbValue(r, "is_employable", rbIsEmployable.Checked.ToString, DBCommon.DBTypeEnum.Boolean)
                ' пенсионер
                DBCommon.SetDbValue(r, "is_pensioner", rbIsPensioner.Checked.ToString, DBCommon.DBTypeEnum.Boolean)

                Dim snils As String = Nothing
                ' A partly typed SNILS is not stored; Nothing is passed unless the whole mask is
                ' filled.
                If mtbPhysicalSNILS.MaskCompleted Then
                    snils = mtbPhysicalSNILS.Text
                End If
                DBCommon.SetDbValue(r, "snils", snils)

                DBCommon.SetDbValue(r, "passport_series", lnkPassport.Passport.Serial)
                DBCommon.SetDbValue(r, "passport_number", lnkPassport.Passport.Number)
                DBCommon.SetDbValue(r, "passport_code", lnkPassport.Passport.GivenCode)
                DBCommon.SetDbValue(r, "passport_given", lnkPassport.Passport.GivenBy)
                ' The passport date is formatted with the current culture's short date pattern and
                ' is empty when no date is set.
                DBCommon.SetDbValue(r, "passport_date", If(lnkPassport.Passport.GivenDate.HasValue, lnkPassport.Passport.GivenDate.GetValueOrDefault.ToShortDateString, String.Empty), DBCommon.DBTypeEnum.Date)
                ' The birth date text is used only when it parses; otherwise an empty value is
                ' passed. The death dates below follow the same rule.
                DBCommon.SetDbValue(r, "date_birth", If(mtbPhysicalDateBirth.ValidateText IsNot Nothing, mtbPhysicalDateBirth.Text, String.Empty), DBCommon.DBTypeEnum.Date)
                DBCommon.SetDbValue(r, "place_birth", tbPhysicalPlaceBirth.Text)
                DBCommon.SetDbValue(r, "email", ctlPhonePicker.Email)

                'Инфа о предыдующих ФИО и паспортах
                Dim perv_fio_list As String = New JavaScriptSerializer().Serialize(CollectPreviousFios())
                DBCommon.SetDbValue(r, "previous_fio_list", perv_fio_list)
                Dim perv_passport_info As String = New JavaScriptSerializer().Serialize(CollectPreviousPassports())
                DBCommon.SetDbValue(r, "previous_passport_info", perv_passport_info)
                'Умер
                DBCommon.SetDbValue(r, "date_death", If(mtbDeathDate.ValidateText IsNot Nothing, mtbDeathDate.Text, String.Empty), DBCommon.DBTypeEnum.Date)
                DBCommon.SetDbValue(r, "deceased_info_series", txtDeceasedInfoSeries.Text, DBCommon.DBTypeEnum.String)
                DBCommon.SetDbValue(r, "deceased_info_number", txtDeceasedInfoNumber.Text, DBCommon.DBTypeEnum.String)
                DBCommon.SetDbValue(r, "deceased_info_given_date", If(mtbDeceasedInfoGivenDate.ValidateText IsNot Nothing, mtbDeceasedInfoGivenDate.Text, String.Empty), DBCommon.DBTypeEnum.Date)
                ' In person mode, category is fixed, name mirrors the computed fullname, and the
                ' manager last name is cleared.
                If _flagSecond Then
                    '!!! Скрытые поля предполагается заполнять значениями по умолчанию
                    DBCommon.SetDbValue(r, "category", "Физическое лицо")

                    '!!! Поля Name и Fullname идентичны и заполняются автоматически, подставлять сюда значения по умолчанию не надо
                    r.fullname = StringUtils.FullName(r.first_name, r.middle_name, r.last_name)
                    ' Because name is copied from fullname, the stored name follows
                    ' StringUtils.FullName, not the "last first middle" string built at the top.
                    r.name = r.fullname

                    r.manager_firstname = txtManagerFirstName.Text

                    DBCommon.SetDbValue(r, "manager_type", IIf(rbTypeFizlico.Checked, "1", "2"), DBCommon.DBTypeEnum.Integer)
                    r.Setmanager_lastnameNull()
                    DBCommon.SetDbValue(r, "inn", tbPhysicalINN.Text.Trim, DBCommon.DBTypeEnum.String)
                    DBCommon.SetDbValue(r, "ogrn", tbPhysicalOGRN.Text.Trim, DBCommon.DBTypeEnum.String)


                    ' The person properties tab supplies its own content for the json column.
                    DBCommon.SetDbValue(r, "json", UcPhysicalProps1.Content)


                    ' Получение прожиточного минимума по предприятию
                    If UcReceivingPaymentsTab1.Content IsNot Nothing Then
                        _paymentReceiverInfo = UcReceivingPaymentsTab1.Content
                    End If

                    DBCommon.SetDbValue(r, "is_receive_living_wage", _paymentReceiverInfo.IsReceive, DBCommon.DBTypeEnum.Boolean)
                    DBCommon.SetDbValue(r, "transfer_living_wage_kind", CInt(_paymentReceiverInfo.TransferKind), DBCommon.DBTypeEnum.Integer)
                    ' The living wage counts as confirmed for every transfer kind except
                    ' PermissonFund.
                    DBCommon.SetDbValue(r, "is_confirmed_living_wage", _paymentReceiverInfo.TransferKind <> TransferKindEnum.PermissonFund, DBCommon.DBTypeEnum.Boolean)
                    DBCommon.SetDbValue(r, "living_wage_account_group", CInt(_paymentReceiverInfo.AccountGroup), DBCommon.DBTypeEnum.Integer)

                    ' Создание контакта для перечисления прожиточного минимума
                    If _paymentReceiverInfo.TransferKind = TransferKindEnum.ThirdPerson AndAlso
                      Not Guid.TryParse(CType(_paymentReceiverInfo, PaymentReceiver).Id, Nothing) AndAlso
                      Not String.IsNullOrEmpty(CType(_paymentReceiverInfo, PaymentReceiver).Name) Then

                        ' The name splits into at most three parts: "Petrov Petr Petrovich Jr"
                        ' gives last "Petrov", first "Petr" and middle "Petrovich Jr". A single
                        ' word creates no contact.
                        Dim names = CType(_paymentReceiverInfo, PaymentReceiver).Name.Split({" "c}, 3)

                        If names.Length > 1 Then
                            Dim ds = New ContactDS
                            Dim row As ContactDS.ContactRow = ContactBO.NewContactRow(ds)
                            row.lastname = names(0)
                            row.firstname = names(1)
                            If names.Length > 2 Then
                                row.middlename = names(2)
                            End If
                            row.type_id = DBCommon.GetGuid(DBCommon.ContactType.Person)
                            row.description = "Контрагент создан для перечисления прожиточного минимума должника " & DebtorRow.fullname
                            ds.Contact.AddContactRow(row)
                            CType(_paymentReceiverInfo, PaymentReceiver).Id = ContactBO.Create(ds, Nothing).ToString()
                        End If

                    End If

                    ' An empty Id clears the contact column, but a non-empty Id is written only
                    ' for ThirdPerson; other kinds leave the column unchanged.
                    If String.IsNullOrEmpty(CType(_paymentReceiverInfo, PaymentReceiver).Id) Then
                        r.Setliving_wage_contact_idNull()
                    Else
                        If _paymentReceiverInfo.TransferKind = TransferKindEnum.ThirdPerson Then
                            DBCommon.SetDbValue(r, "living_wage_contact_id", CType(_paymentReceiverInfo, PaymentReceiver).Id, DBCommon.DBTypeEnum.Guid)
                        End If
                    End If

                    ' The recipient's requisites are stored as JSON produced by Newtonsoft.Json.
                    DBCommon.SetDbValue(r, "living_wage_requisites", Newtonsoft.Json.JsonConvert.SerializeObject(CType(_paymentReceiverInfo, PaymentReceiver).GetReceiverRequisites()))


                Else
                    ' For an organisation the identifiers, name and full name come from the
                    ' organisation fields. The manager last name is kept only when rbTypeFizlico
                    ' is checked.
                    DBCommon.SetDbValue(r, "category", cmbCategory.Text, DBCommon.DBTypeEnum.String)
                    DBCommon.SetDbValue(r, "kpp", txtKPP.Text.Trim, DBCommon.DBTypeEnum.String)
                    DBCommon.SetDbValue(r, "inn", txtINN.Text.Trim, DBCommon.DBTypeEnum.String)
                    DBCommon.SetDbValue(r, "ogrn", txtOgrn.Text.Trim, DBCommon.DBTypeEnum.String)
                    DBCommon.SetDbValue(r, "name", txtName.Text.Trim, DBCommon.DBTypeEnum.String)
                    DBCommon.SetDbValue(r, "fullname", txtFullName.Text.Trim, DBCommon.DBTypeEnum.String)
                    If rbTypeFizlico.Checked Then
                        DBCommon.SetDbValue(r, "manager_firstname", txtManagerFirstName.Text)
                        DBCommon.SetDbValue(r, "manager_lastname", txtManagerLastName.Text)
                    Else
                        DBCommon.SetDbValue(r, "manager_firstname", txtManagerFirstName.Text)
                        r.Setmanager_lastnameNull()
                    End If
                End If
                DBCommon.SetDbValue(r, "deregistred", cbDeregistered.Checked.ToString, DBCommon.DBTypeEnum.Boolean)

                ' A chosen declension is saved through the person declension DAO. The row's
                ' declension_id is assigned only when it is null, so an existing link is not
                ' replaced.
                If lnkNameDeclension.DeclensionId <> Guid.Empty Then
                    Dim dao As INameDeclensionDAO(Of DeclensionFIOInfo) = GARTARO.NameDeclension.Data.DeclensionDAOFactory.CreateForPerson(DB.g_Connection)
                    dao.AddOrUpdate(lnkNameDeclension.DeclensionInfo, lnkNameDeclension.DeclensionId, Nothing)
                    If r.Isdeclension_idNull Then
                        r.declension_id = lnkNameDeclension.DeclensionId
                    End If
                End If

                ' A new debtor gets the current manager and is created. Its new id replaces
                ' Guid.Empty in _debtorId and is written into every non-deleted account row. The
                ' account rows are only updated in memory here.
                If _debtorId = Guid.Empty Then
                    r.manager_id = WorkspaceState.CurrentManagerId

                    Dim deptorId As Guid = DeptorBO.Create(_debtorDataSet, Nothing)
                    _debtorId = deptorId
                    For Each accountRow As DeptorAccountDS.DeptorAccountRow In UcDebtorAccountsTab1.DebtorAccountDS.DeptorAccount.Rows
                        If accountRow.RowState <> DataRowState.Deleted Then
                            accountRow.deptor_id = deptorId
                        End If
                    Next
                Else
                    ' Before an update, personal_documents is reloaded from the stored JSON for
                    ' this debtor, or set to null when there is none.
                    Dim doc As String =
                        DeptorBO.GetPersonalDocumentsJSON(_debtorId, Nothing, Nothing)
                    If Not String.IsNullOrEmpty(doc) Then
                        r.personal_documents = doc
                    Else
                        r.Setpersonal_documentsNull()
                    End If
                    ' The update method is chosen from the host's contract number through
                    ' NeedUseNewMethod.
                    DeptorBO.Update(_debtorDataSet, DeptorBO.NeedUseNewMethod(Launcher.Host.ContractNumber))
                    ' Spouse contacts are created only on updates of a person, after the debtor
                    ' row has been written.
                    If _flagSecond Then
                        'прежде обновим информацию о супругах
                        CreateSpouseContacts(GetSpouses(), _debtorPhysicalModel?.spouses, r)
                    End If
                End If
            End With

            ' The cache refresh result is only logged; a failed refresh does not stop the save.
            If _flagSecond Then

                'Обновляем кеш
                If RefreshPhysicalCache() Then
                    _log.Debug("Обновление кеша произошло успешно")
                Else
                    _log.Debug("Обновление кеша не произошло")
                End If

            End If

            ' Folders are renamed only when the normalized stored name differs from the normalized
            ' typed name. The target folder name comes from r.name after the save.
            If Util.NormalizeFileName(curName) <> Util.NormalizeFileName(debtorName) Then
                Dim oldFolderName As String = Util.NormalizeFileName(curName)
                Dim newFolderName As String = Util.NormalizeFileName(r.name)
                Dim restorer As New DebtorFolderRenameHandler(Me)
                Try
                    FileStorageBO.RenameDebtorFolders(r.deptor_id, oldFolderName, newFolderName, Nothing)
                Catch ex As DebtorFolderRenameException
                    ' A rename failure is logged, and the old name goes back into both the dataset
                    ' and the form fields. The error is then shown and the dialog stays open,
                    ' while the database already holds the new name.
                    _log.Error("Произошла ошибка при переименовании папок должника в файловом хранилище.", ex.InnerException)
                    restorer.UpdateDebtorName(curLastName, curFirstName, curMiddleName, curName, _debtorDataSet)
                    Me.SetNameFields(curLastName, curFirstName, curMiddleName, curName)
                    restorer.ShowRenameError(ex)
                    DialogResult = Windows.Forms.DialogResult.None
                Catch
                    ' Any other error also restores the old name and then rethrows, so the outer
                    ' Catch shows it and keeps the dialog open.
                    restorer.UpdateDebtorName(curLastName, curFirstName, curMiddleName, curName, _debtorDataSet)
                    Me.SetNameFields(curLastName, curFirstName, curMiddleName, curName)
                    Throw
                End Try
            End If
        Catch ex As Exception
            ' Errors from duplicate checks, creation, update or casts all end here, leaving the
            ' dialog open with DialogResult None.
            Alert.ShowErrorBox(ex)
            DialogResult = Windows.Forms.DialogResult.None
        Finally
            ' The wait cursor set at the start is cleared on every path, including the early Exit
            ' Sub returns.
            Cursor = Cursors.Default
        End Try
    End Sub
End Class
End Namespace
