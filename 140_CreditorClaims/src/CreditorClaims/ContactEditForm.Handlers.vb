' Collects a contact's data from the edit controls into a ContactDS row and keeps dependent
' controls in line with the selected contact type and the user's choices. It also handles side
' actions: filling addresses from a debtor menu, picking and opening a bank contact, copying
' addresses to the clipboard, requesting an EGRUL extract, and listing analytics queries in a
' grid. BuildContactRow uses the ContactType2 selected in cmbTypes to decide which name, person
' and bank columns it writes, and FillRegionFields turns each region combo into an id column and a
' name column. Handlers share ContactData.Contact(0) and ContactCache.Contact(0) as the edited
' row. MarkRegionChanged sets _isInitialized, which CloseAndNotifyController reads to decide
' whether to save before closing. The debtor menu is built once, and its item positions index
' _debtorDataSet.Deptor, so the two must stay in the same order.
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Data.DBCommon
Imports OBVEVO.UIBase
Imports OBVEVO.Common
Imports OBVEVO.Common.Util
Imports OBVEVO.Common.StringUtils
Imports OBVEVO.Common.Enums
Imports OBVEVO.Common.CS
Imports OBVEVO.Common.CS.UI
Imports OBVEVO.Common.CS.UI.Grids

Namespace CreditorClaims
Partial Public Class ContactEditForm
    Inherits Form


#Region "  -  Private classes  -  "

    ''' <summary>
    ''' Per-type flags that BuildContactRow, UpdateAccreditedState and UpdatePassportVisibility read
    ''' from the item selected in cmbTypes to decide which columns are written and which controls
    ''' are enabled.
    ''' </summary>
    Private Class ContactType2
#Region "  -  Fields  -  "

        ''' <summary>
        ''' With the defaults, the parameterless constructor yields a type with an empty id and
        ''' every flag false.
        ''' </summary>
        Public TypeId As Guid = Guid.Empty
        Public Title As String = String.Empty
        Public IsPerson As Boolean = False
        Public AllowsAccreditation As Boolean = False
        Public ShowBankFields As Boolean = False
        Public ShowAccountFields As Boolean = False
        Public ShowRegistrationFields As Boolean = False
        Public UsesNameParts As Boolean = False
        Public UsesFirstName As Boolean = False
        Public HasCustomFields As Boolean = False
        Public IsSpecial As Boolean = False
#End Region

#Region "  -  Constructors  -  "

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Arguments are copied positionally into the fields, and most are Booleans, so swapping
        ''' two of them in a call still compiles but silently changes the type's behaviour.
        ''' </summary>
        Public Sub New(type_id As Guid, type_title As String, is_person As Boolean, allows_accreditation As Boolean, show_bank_fields As Boolean, show_account_fields As Boolean, show_registration_fields As Boolean, uses_name_parts As Boolean, uses_first_name As Boolean, has_custom_fields As Boolean, is_special As Boolean)
            TypeId = type_id
            Title = type_title
            IsPerson = is_person
            AllowsAccreditation = allows_accreditation
            ShowBankFields = show_bank_fields
            ShowAccountFields = show_account_fields
            ShowRegistrationFields = show_registration_fields
            UsesNameParts = uses_name_parts
            UsesFirstName = uses_first_name
            HasCustomFields = has_custom_fields
            IsSpecial = is_special
        End Sub

#End Region

#Region "  -  ToString  -  "

        ''' <summary>
        ''' Возвращает строковое представление объекта
        ''' </summary>
        ''' <returns>Строковое представление объекта</returns>
        Public Overrides Function ToString() As String
            ' Returns only the title, so a list that renders items through ToString, such as
            ' cmbTypes, shows the type's title.
            Return Title
        End Function

#End Region
    End Class

    Partial Private Class AnalyticsHistoryController
        Implements IController

        ''' <summary>
        ''' Both are set only in the constructor; LoadAnalyticsQueries passes the analytics grid and
        ''' this form.
        ''' </summary>
        Private _listControl As BaseXceedListControl = Nothing
        Private _owner As Form = Nothing

        Public Sub New(listControl As BaseXceedListControl, owner As Form)
            _owner = owner
            _listControl = listControl
        End Sub
    End Class

#End Region

#Region "  -  Private methods  -  "

    ''' <summary>
    ''' Сохраняет информацию, изменения в табличной части "Контакты" в Dataset
    ''' </summary>
    Private Function BuildContactRow() As ContactDS.ContactRow
        ' Writes into the existing first row of ContactData.Contact rather than adding one, so the
        ' table must already hold a row; the same row object is returned, so the dataset already
        ' carries the edits.
        Dim rowContact As ContactDS.ContactRow = ContactData.Contact(0)
        With ContactData.Contact
            ' cmbTypes must have a ContactType2 selected; with no selection, reading TypeId
            ' throws. Every value is passed to SetDbValue as text tagged with its DBTypeEnum.
            SetDbValue(rowContact, "type_id", FormatGuid(CType(cmbTypes.SelectedItem, ContactType2).TypeId), DBTypeEnum.Guid)
            SetDbValue(rowContact, "director", txtDirector.Text, DBTypeEnum.String)

            'Пол
            SetDbValue(rowContact, "sex", rMale.Checked.ToString(), DBTypeEnum.Boolean)

            'Адрес
            SetDbValue(rowContact, "post_index", tbPostIndex.Text, DBTypeEnum.String)
            SetDbValue(rowContact, "country", tbCountry.Text, DBTypeEnum.String)
            ' Writes both the region name into region1 and its code into id_region; the postal
            ' address repeats this with region2 and id_region_postal.
            FillRegionFields(rowContact, cbRegion, "region1", "id_region")
            SetDbValue(rowContact, "city", tbCity.Text, DBTypeEnum.String)
            SetDbValue(rowContact, "a_address", tbAddress.Text, DBTypeEnum.String)

            'Почтовый адрес
            SetDbValue(rowContact, "post_index2", tbPostIndex2.Text, DBTypeEnum.String)
            SetDbValue(rowContact, "country2", tbCountry2.Text, DBTypeEnum.String)
            FillRegionFields(rowContact, cbRegion2, "region2", "id_region_postal")
            SetDbValue(rowContact, "city2", tbCity2.Text, DBTypeEnum.String)
            SetDbValue(rowContact, "a_address2", tbAddress2.Text, DBTypeEnum.String)

            'Телефон
            SetDbValue(rowContact, "phone_code", tbPhoneCode.Text, DBTypeEnum.String)
            SetDbValue(rowContact, "phone", tbPhoneNumber.Text, DBTypeEnum.String)
            SetDbValue(rowContact, "fax", tbFax.Text, DBTypeEnum.String)
            SetDbValue(rowContact, "celphone", tbMobile.Text, DBTypeEnum.String)

            'EMail
            SetDbValue(rowContact, "email", tbEmail.Text, DBTypeEnum.String)
            'Примечание
            SetDbValue(rowContact, "description", tbDescription.Text, DBTypeEnum.String)

            'Свидетельство
            SetDbValue(rowContact, "passport_id", FormatGuid(CType(cbPassport.SelectedValue, Guid)), DBTypeEnum.Guid)
            SetDbValue(rowContact, "inn", txtINN.Text, DBTypeEnum.String)
            SetDbValue(rowContact, "kpp", txtKPP.Text, DBTypeEnum.String)
            SetDbValue(rowContact, "ogrn", txtOgrn.Text, DBTypeEnum.String)
            SetDbValue(rowContact, "passport_series", txtPassportSeries.Text, DBTypeEnum.String)
            SetDbValue(rowContact, "passport_number", txtPassportNumber.Text, DBTypeEnum.String)
            SetDbValue(rowContact, "passport_given", txtPassportGiven.Text, DBTypeEnum.String)

            'Банковский счет
            SetDbValue(rowContact, "bank_is_structured", CStr(rbBankStructured.Checked), DBTypeEnum.Boolean)
            Dim cti As ContactType2 = CType(cmbTypes.SelectedItem, ContactType2)
            ' The order of these blocks matters because they write the same columns. UsesNameParts
            ' writes txtKod and txtBIK, UsesFirstName may then overwrite firstname with txtKod,
            ' and IsPerson finally overwrites lastname, firstname and middlename. A type with both
            ' UsesNameParts and IsPerson therefore ends with tbFirstName in firstname.
            If cti.UsesNameParts Then
                SetDbValue(rowContact, "middlename", txtKod.Text, DBTypeEnum.String)
                SetDbValue(rowContact, "firstname", txtBIK.Text, DBTypeEnum.String)
            End If

            If cti.UsesFirstName Then
                SetDbValue(rowContact, "firstname", txtKod.Text, DBTypeEnum.String)
            End If

            ' Persons keep their own name parts and the licence account and get an empty short
            ' name; other types store the full name in lastname and have bank_licschet nulled.
            If cti.IsPerson Then
                SetDbValue(rowContact, "lastname", tbLastName.Text.Trim(), DBTypeEnum.String)
                SetDbValue(rowContact, "firstname", tbFirstName.Text.Trim(), DBTypeEnum.String)
                SetDbValue(rowContact, "middlename", tbMiddleName.Text.Trim(), DBTypeEnum.String)
                SetDbValue(rowContact, "bank_licschet", tbBankLicschet.Text, DBTypeEnum.String)
                SetDbValue(rowContact, "shortname", String.Empty, DBTypeEnum.String)
            Else
                SetDbValue(rowContact, "lastname", txtFullName.Text.Trim(), DBTypeEnum.String)
                SetDbValue(rowContact, "shortname", tbShortName.Text.Trim(), DBTypeEnum.String)
                rowContact.Setbank_licschetNull()
            End If

            ' Structured mode writes the separate bank columns and nulls the free-text requisites;
            ' the other mode does the reverse and also nulls bank_licschet and account_contact_id.
            ' Neither mode leaves values from the other in the row, and in unstructured mode
            ' bank_licschet is nulled even for persons.
            If rbBankStructured.Checked Then
                ' The linked bank counts only when the picker's tag holds a non-empty Guid;
                ' otherwise the link id is nulled while the typed bank name is still saved.
                If LinkSearchBank.txtText.Tag IsNot Nothing AndAlso CType(LinkSearchBank.txtText.Tag, Guid) <> Guid.Empty Then
                    SetDbValue(rowContact, "account_contact_id", FormatGuid(CType(LinkSearchBank.txtText.Tag, Guid)), DBTypeEnum.Guid)
                Else
                    rowContact.Setaccount_contact_idNull()
                End If
                SetDbValue(rowContact, "bank_name", LinkSearchBank.txtText.Text, DBTypeEnum.String)
                SetDbValue(rowContact, "bank_bik", tbBankBIK.Text, DBTypeEnum.String)
                SetDbValue(rowContact, "bank_korrschet", tbBankKorrschet.Text, DBTypeEnum.String)
                SetDbValue(rowContact, "bank_schet", tbBankSchet.Text, DBTypeEnum.String)
                SetDbValue(rowContact, "bank_branch_name", tbBankBranchName.Text, DBTypeEnum.String)

                rowContact.Setbank_requisitesNull()
            Else
                SetDbValue(rowContact, "bank_requisites", tbBankRequisites.Text, DBTypeEnum.String)

                rowContact.Setbank_nameNull()
                rowContact.Setbank_bikNull()
                rowContact.Setbank_korrschetNull()
                rowContact.Setbank_schetNull()
                rowContact.Setbank_branch_nameNull()
                rowContact.Setbank_licschetNull()
                rowContact.Setaccount_contact_idNull()
            End If

            'Аккредитация на УТП
            SetDbValue(rowContact, "isAccredited", cbIsAccredited.Checked.ToString(), DBTypeEnum.Boolean)
        End With
        Return rowContact
    End Function

    ''' <summary>
    ''' With a list item selected, the combo's value is the region code: it goes to idColumn, and
    ''' the name from RegionByCode goes to regionColumn, or an empty string if the lookup finds
    ''' nothing. With typed text, idColumn is cleared, and CodeByRegion tries to map the text back
    ''' to a code. A numeric code fills both columns as a selection would; otherwise the typed text
    ''' is stored as the name and the id stays DBNull. Example: text mapped to code "77" stores id
    ''' 77 and RegionByCode(77) as the name.
    ''' </summary>
    Private Sub FillRegionFields(row As ContactDS.ContactRow, combo As ComboBox, regionColumn As String, idColumn As String)
        If combo.SelectedIndex <> -1 Then
            ' SelectedValue is converted to text for SetDbValue, and to Integer again just below
            ' for the name lookup.
            SetDbValue(row, idColumn, CType(combo.SelectedValue, String), DBTypeEnum.Integer)
            Dim regionName As String = RegionAddressHelper.RegionByCode(CInt(combo.SelectedValue))
            If String.IsNullOrEmpty(regionName) Then
                regionName = String.Empty
            End If
            SetDbValue(row, regionColumn, regionName, DBTypeEnum.String)
        Else
            ' Cleared first so an id from an earlier selection never survives when the typed text
            ' cannot be resolved.
            row(idColumn) = DBNull.Value
            Dim code As String = RegionAddressHelper.CodeByRegion(combo.Text, False)
            If Not String.IsNullOrEmpty(code) Then
                Dim id As Integer = -1
                If Int32.TryParse(code, id) Then
                    SetDbValue(row, idColumn, CStr(id), DBTypeEnum.Integer)
                    Dim name As String = RegionAddressHelper.RegionByCode(id)
                    If String.IsNullOrEmpty(name) Then
                        name = String.Empty
                    End If
                    SetDbValue(row, regionColumn, name, DBTypeEnum.String)
                Else
                    SetDbValue(row, regionColumn, combo.Text, DBTypeEnum.String)
                End If
            Else
                SetDbValue(row, regionColumn, combo.Text, DBTypeEnum.String)
            End If
        End If
    End Sub

#End Region

#Region "  -  Control events  -  "
    Private Sub PrintContactReport(sender As Object, e As EventArgs) Handles btnPrint.Click
        ' Only ContactId is passed, so edits still in the controls are not part of the call.
        OBVEVO.Reports.BO.ReportBO.PrintContact(ContactId)
    End Sub

    ''' <summary>
    ''' Вывод связанных должников контакта
    ''' </summary>
    Private Sub ShowDeptorBindings()
        DeptorBindingList.SetContact(ContactId)
    End Sub

    ''' <summary>
    ''' Runs on each text change of the bank picker. The open link is disabled first, and re-enabled
    ''' only when the tag holds a non-empty Guid and that contact loads. Its firstname and
    ''' middlename then fill the BIK and correspondent account boxes. This mirrors BuildContactRow,
    ''' which stores txtBIK in firstname and txtKod in middlename for UsesNameParts types.
    ''' </summary>
    Private Sub LoadBankContact(sender As Object, e As EventArgs) Handles LinkSearchBank.TextChanged
        lnkBank.Enabled = False
        If LinkSearchBank.txtText.Tag IsNot Nothing AndAlso CType(LinkSearchBank.txtText.Tag, Guid) <> Guid.Empty Then
            Dim ds As OBVEVO.Data.ContactDS = OBVEVO.Data.BO.ContactBO.GetById(CType(LinkSearchBank.txtText.Tag, Guid), Nothing)
            If ds.Contact.Count > 0 Then
                Dim row As ContactDS.ContactRow = ds.Contact.Item(0)
                LinkSearchBank.txtText.Tag = row.contact_id
                tbBankBIK.Text = row.firstname
                tbBankKorrschet.Text = row.middlename
                lnkBank.Enabled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Accreditation is offered to persons and to types flagged AllowsAccreditation. Otherwise the
    ''' box is unchecked before it is disabled, so BuildContactRow saves isAccredited as false.
    ''' </summary>
    Private Sub UpdateAccreditedState()
        Dim cti As ContactType2 = CType(cmbTypes.SelectedItem, ContactType2)
        If cti.IsPerson OrElse cti.AllowsAccreditation Then
            cbIsAccredited.Enabled = True
        Else
            cbIsAccredited.Checked = False
            cbIsAccredited.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Hiding the group also empties series, number and issuer, so a non-person type saves empty
    ''' strings instead of text typed while a person type was selected.
    ''' </summary>
    Private Sub UpdatePassportVisibility()
        Dim cti As ContactType2 = CType(cmbTypes.SelectedItem, ContactType2)
        If cti.IsPerson Then
            grpPassport.Enabled = True
            grpPassport.Visible = True
        Else
            grpPassport.Enabled = False
            grpPassport.Visible = False
            txtPassportSeries.Text = String.Empty
            txtPassportNumber.Text = String.Empty
            txtPassportGiven.Text = String.Empty
        End If
    End Sub

    ''' <summary>
    ''' An error from showing the menu, or one that escapes PopulateDeptorMenu's own handler, is
    ''' reported and then closes the whole form.
    ''' </summary>
    Private Sub OnFillClick(sender As Object, e As EventArgs) Handles btnFill.Click
        Try
            PopulateDeptorMenu()
            ' The offset of the button's height opens the menu just below the button.
            cmDeptors.Show(btnFill, New Point(0, btnFill.Height))
        Catch ex As Exception
            Alert.ShowErrorBox(ex)
            Me.Close()
        End Try
    End Sub

    ''' <summary>
    ''' The menu is built only while _debtorDataSet is Nothing, so later clicks reuse it. Menu item
    ''' i corresponds to Deptor row i because items are added in table order. On failure both the
    ''' dataset and the menu are reset, so the next click rebuilds them instead of showing a partial
    ''' menu.
    ''' </summary>
    Private Sub PopulateDeptorMenu()
        If IsNothing(_debtorDataSet) Then
            Try
                _debtorDataSet = DeptorBO.GetAll(False, Nothing)
                For Each DeptorRow As DeptorDS.DeptorRow In _debtorDataSet.Deptor
                    AddHandler cmDeptors.MenuItems.Add(DeptorRow.name).Click, AddressOf OnDeptorMenuItemClick
                Next
            Catch ex As Exception
                _debtorDataSet = Nothing
                cmDeptors.MenuItems.Clear()
                Alert.ShowErrorBox(ex)
            End Try
        End If
    End Sub

    Private Sub OnDeptorMenuItemClick(sender As Object, e As EventArgs)
        ' MenuItem.Index is the item's position in cmDeptors, so this lookup holds only while the
        ' menu contains exactly the debtor items, in table order.
        FillFromDeptor(_debtorDataSet.Deptor(CType(sender, MenuItem).Index))
    End Sub

    ''' <summary>
    ''' Copies the debtor's registration address and phone code into the cached row, and its postal
    ''' address only when chbCopy is unchecked. Only the registration controls are then refreshed,
    ''' and country is emptied. With chbCopy checked, setting cbRegion.Text also runs
    ''' CopyRegionIfChecked, which mirrors the region into cbRegion2.
    ''' </summary>
    Private Sub FillFromDeptor(deptor As DeptorDS.DeptorRow)
        ContactCache.Contact(0).post_index = deptor.post_index
        ContactCache.Contact(0).city = deptor.city
        ContactCache.Contact(0).a_address = deptor.a_address
        ContactCache.Contact(0).region1 = deptor.region1

        If Not chbCopy.Checked Then
            ContactCache.Contact(0).post_index2 = deptor.post_index2
            ContactCache.Contact(0).city2 = deptor.city2
            ContactCache.Contact(0).a_address2 = deptor.a_address2
            ContactCache.Contact(0).region2 = deptor.region2
        End If
        ContactCache.Contact(0).phone_code = deptor.phone_code
        With ContactCache.Contact
            tbPostIndex.Text = StringDBValue(deptor, "post_index", DBTypeEnum.String)
            cbRegion.Text = StringDBValue(deptor, "region1", DBTypeEnum.String)
            tbCity.Text = StringDBValue(deptor, "city", DBTypeEnum.String)
            tbAddress.Text = StringDBValue(deptor, "a_address", DBTypeEnum.String)
            tbCountry.Text = String.Empty
            tbPhoneCode.Text = StringDBValue(deptor, "phone_code", DBTypeEnum.String)

            ' Validation is rerun after these programmatic edits, and the EGRUL button follows the
            ' OK button's state.
            btnOk.Enabled = ValidateForm()
            btnExtractFromEGRUL.Enabled = btnOk.Enabled
        End With
    End Sub


    ''' <summary>
    ''' Both radio buttons raise this handler, so exactly one set of bank inputs is enabled,
    ''' matching the columns BuildContactRow writes.
    ''' </summary>
    Private Sub UpdateBankStructuredState(sender As Object, e As EventArgs) Handles rbBankStructured.CheckedChanged, rbBankNotStructured.CheckedChanged
        tlpBankStructured.Enabled = rbBankStructured.Checked
        tbBankRequisites.Enabled = Not rbBankStructured.Checked
    End Sub

    Private Sub OpenContactDialog(sender As Object, e As EventArgs) Handles lnkBank.Click
        ' The TypeOf test stops a non-Guid tag from failing the cast. The linked bank opens in a
        ' nested instance of this form, shown modally and disposed by Using when it closes.
        If LinkSearchBank.txtText.Tag IsNot Nothing AndAlso TypeOf LinkSearchBank.txtText.Tag Is Guid Then
            Using ceditor As New ContactEditForm(CType(LinkSearchBank.txtText.Tag, Guid), Guid.Empty, False, False)
                ceditor.ShowDialog(Me)
            End Using
        End If
    End Sub

    Private Sub SelectBankContact(sender As UCObjectPicker, row As DataRow) Handles LinkSearchBank.Selected
        ' The tag is set before the text, so any handler reacting to the text sees the new id;
        ' BuildContactRow later saves the tag as account_contact_id and the text as bank_name.
        LinkSearchBank.txtText.Tag = CType(row, ContactDS.ContactRow).contact_id
        LinkSearchBank.txtText.Text = CType(row, ContactDS.ContactRow).lastname
    End Sub

    ''' <summary>
    ''' Keeps the picker's text width equal to the branch name box; OnBankWidthResize calls this
    ''' again whenever that box is resized.
    ''' </summary>
    Private Sub SetBankTextWidth()
        LinkSearchBank.SetWidthText(tbBankBranchName.Width)
    End Sub

    ''' <summary>
    ''' Shared by most edit controls. Any change marks the form as edited through _isInitialized,
    ''' but only when _hasAccess is set, so without access CloseAndNotifyController never saves.
    ''' </summary>
    Private Sub MarkRegionChanged(sender As Object, e As EventArgs) Handles cmbTypes.SelectedIndexChanged, tbMiddleName.TextChanged, tbFirstName.TextChanged, tbLastName.TextChanged, tbShortName.TextChanged, txtFullName.TextChanged, rFemale.CheckedChanged, rMale.CheckedChanged, tbDescription.TextChanged, tbBankSchet.TextChanged, tbBankKorrschet.TextChanged, tbBankBIK.TextChanged, txtINN.TextChanged, txtKPP.TextChanged, txtOgrn.TextChanged, tbBankLicschet.TextChanged, tbBankBranchName.TextChanged, tbBankRequisites.TextChanged, LinkSearchBank.ContentChanged, txtDirector.TextChanged, txtPassportGiven.TextChanged, txtPassportNumber.TextChanged, txtPassportSeries.TextChanged, txtKod.TextChanged, txtBIK.TextChanged, tbAddress2.TextChanged, tbCity2.TextChanged, cbRegion2.TextChanged, tbPostIndex2.TextChanged, tbAddress.TextChanged, tbCity.TextChanged, cbRegion.TextChanged, tbCountry.TextChanged, tbCountry2.TextChanged, tbEmail.TextChanged, tbPhoneNumber.TextChanged, tbMobile.TextChanged, tbFax.TextChanged, tbPhoneCode.TextChanged
        If _hasAccess Then
            _isInitialized = True
        End If
    End Sub

    Private Sub CloseAndNotifyController(sender As Object, e As EventArgs) Handles btnCreateAnalyticsRequest.Click
        ' The id is read before saving and closing so the contact can be reloaded from storage
        ' afterwards.
        Dim currentContactId As Guid = ContactCache.Contact(0).contact_id
        If _isInitialized Then
            SaveContact(Nothing, Nothing)
        End If

        ' Reloading means inn and ogrn reflect the stored record; Contact(0) throws if no row
        ' comes back.
        Dim row As ContactDS.ContactRow = BO.ContactBO.GetById(currentContactId, Nothing).Contact(0)
        Close()
        Dim main As MainController = TryCast(AMABaseController.Instance, MainController)
        If main IsNot Nothing Then
            Dim inn As String = row.inn
            Dim ogrn As String = row.ogrn
            Dim defaultType As String = String.Empty

            ' For a non-person contact whose stored INN length is not 12, the view opens with the
            ' analytics request history as its default; otherwise defaultType stays empty.
            If ContactCache.Contact(0).type_id <> GetGuid(ContactType.Person) AndAlso inn.Length <> 12 AndAlso inn.Length <> 12 Then
                defaultType = "AnalyticsRequestHistoryWEB"
            End If

            ' The last argument is true only when both INN and OGRN are empty.
            main.OpenContactView(defaultType, row, String.IsNullOrEmpty(inn) AndAlso String.IsNullOrEmpty(ogrn))
        End If
    End Sub

    ''' <summary>
    ''' Queries for the current user's email are looked up by INN first, then by OGRN; with neither
    ''' set, an empty table is used. The access value of the first row picks the column layout for
    ''' the whole grid. Columns are sized from sample strings measured in the grid's 14-point font.
    ''' Settings are then filled, the data is loaded, and comparers, cell viewers and sorting are
    ''' applied.
    ''' </summary>
    Private Sub LoadAnalyticsQueries()

        Dim currentUserEmail As String = Settings.Instance.ALastUserEmail
        Dim dt As AnalyticsQueryDS.AnalyticsQueryDataTable = Nothing

        If Not String.IsNullOrEmpty(ContactCache.Contact(0).inn) Then
            dt = AnalyticsQueryBO.GetByINNAndEmail(ContactCache.Contact(0).inn, currentUserEmail).AnalyticsQuery
        ElseIf Not String.IsNullOrEmpty(ContactCache.Contact(0).ogrn) Then
            dt = AnalyticsQueryBO.GetByOGRNAndEmail(ContactCache.Contact(0).ogrn, currentUserEmail).AnalyticsQuery
        Else
            dt = New AnalyticsQueryDS.AnalyticsQueryDataTable()
        End If

        ' Defaults to 1 when there are no rows. Levels 1 and 3 give the same columns, 2 titles the
        ' OGRN column differently, and any other value shows neither INN nor OGRN.
        Dim accessLevel As Integer = 1
        If dt IsNot Nothing AndAlso dt.Count > 0 Then
            accessLevel = CType(dt(0).access, Integer)
        End If


        Dim font As New Drawing.Font("Times New Roman", 14)
        tblAnalyticsQueries.Font = font
        Dim shapeWidthString As String = "##########"
        Dim ogrnWidthString As String = "#############"
        Dim dateWidthString As String = "#################"
        Dim innWidth As Integer
        Dim ogrnWidth As Integer
        Dim colTypeWidth As Integer
        Dim dateWidth As Integer

        ' CreateGraphics gives a drawing surface for measuring, disposed by Using; each measured
        ' width is cut by 2 pixels.
        Using g As Drawing.Graphics = CreateGraphics()
            colTypeWidth = CInt(g.MeasureString("ЕГРЮЛ", font).Width) - 2
            innWidth = CInt(g.MeasureString(shapeWidthString, font).Width) - 2
            ogrnWidth = CInt(g.MeasureString(ogrnWidthString, font).Width) - 2
            dateWidth = CInt(g.MeasureString(dateWidthString, font).Width) - 2
        End Using

        Dim coll As New List(Of ColumnInfo)
        ' Width 0 keeps the id among the columns without giving it any display width.
        coll.Add(New ColumnInfo("analytics_query_id", String.Empty, 0, True, False))
        coll.Add(New ColumnInfo("type", "Тип запроса", colTypeWidth, True, True))
        Select Case accessLevel
            Case 1 ' юр.лицо
                coll.Add(New ColumnInfo("inn", "ИНН", innWidth, True, True))
                coll.Add(New ColumnInfo("ogrn", "ОГРН", ogrnWidth, True, True))

            Case 3
                coll.Add(New ColumnInfo("inn", "ИНН", innWidth, True, True))
                coll.Add(New ColumnInfo("ogrn", "ОГРН", ogrnWidth, True, True))

            Case 2 ' инд.предприниматель
                coll.Add(New ColumnInfo("inn", "ИНН", innWidth, True, True))
                coll.Add(New ColumnInfo("ogrn", "ОГРНИП", ogrnWidth, True, True))
        End Select
        coll.Add(New ColumnInfo("status", "Статус", 120, True, True))
        ' date_complete is the initial sort column, descending. Its comparer is replaced below,
        ' because the column is declared as a string type.
        coll.Add(New ColumnInfo("date_complete", "Выполнен", dateWidth, True, True, GridColumnTypes.String, Xceed.Grid.SortDirection.Descending, 0))

        Dim st As New USettings.GridSettings("AnalyticsQueries", String.Empty, String.Empty, True)
        Helpers.GridHelper.FillGridSettings(st, coll.ToArray())

        ' The same grid and this form are handed to the controller that
        ' AnalyticsHistoryController's constructor stores.
        tblAnalyticsQueries.DataLoad(st, New AnalyticsHistoryController(tblAnalyticsQueries, Me), dt, False)

        ' Set after DataLoad, once the grid holds its columns; the type and status lookups below
        ' are checked for Nothing before viewers are attached.
        tblAnalyticsQueries.Grid.Columns("date_complete").DataComparer = New DateTimeComparer()

        Dim cln As Xceed.Grid.Column = tblAnalyticsQueries.Grid.Columns("type")
        If cln IsNot Nothing Then
            cln.CellViewer = New TypeCellViewer()
        End If

        cln = tblAnalyticsQueries.Grid.Columns("status")
        If cln IsNot Nothing Then
            cln.CellViewer = New StatusCellViewer()
        End If

        ' Sorting from the settings is applied last, after comparers and viewers are in place.
        Helpers.GridHelper.SetSortedGrid(tblAnalyticsQueries.Grid, st)
    End Sub

    Private Sub CopyAddress(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkCopyFullRegAddress.LinkClicked
        ' Nothing is copied when the built address is empty, because Clipboard.SetText throws on
        ' an empty string.
        Dim text As String = Address(tbPostIndex.Text, tbCountry.Text, cbRegion.Text, tbCity.Text, tbAddress.Text, False)
        If Not String.IsNullOrEmpty(text) Then
            Clipboard.SetText(text)
        End If
    End Sub

    Private Sub CopySecondAddress(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkCopyFullPostAddress.LinkClicked
        ' Same as CopyAddress, but built from the postal address controls.
        Dim text As String = Address(tbPostIndex2.Text, tbCountry2.Text, cbRegion2.Text, tbCity2.Text, tbAddress2.Text, False)
        If Not String.IsNullOrEmpty(text) Then
            Clipboard.SetText(text)
        End If
    End Sub

    Private Sub GenerateEgrulExtract(sender As Object, e As EventArgs) Handles btnExtractFromEGRUL.Click
        ' The licence is refreshed before its support date is checked. If support has lapsed, the
        ' activation dialog is shown and the method returns without any extract or statistics
        ' call.
        WorkspaceState.InitializeLicense()
        'проверяем если лицензия отзвана, то предлагаем заказать новую лицензию
        If WorkspaceState.MaxSupportDate < DateTime.Now Then
            Dim formOutOfSupport As New SupportActivationForm() With {
                .StartPosition = FormStartPosition.CenterParent
            }
            formOutOfSupport.ShowDialog(Me)
            Return
        End If

        ' At least one of OGRN or INN is needed; with only INN, the user is warned and the extract
        ' is still requested.
        If String.IsNullOrEmpty(txtOgrn.Text) AndAlso String.IsNullOrEmpty(txtINN.Text) Then
            Alert.Info(Me, "Для получения выписки из ЕГРЮЛ нужно заполнить ОГРН или ИНН")
        Else
            If String.IsNullOrEmpty(txtOgrn.Text) Then
                Alert.Info(Me, "Т.к. ОГРН не заполнено, Вы можете получить неточную информацию о предприятии")
            End If

            Dim folder As String = OBVEVO.Data.BO.FileStorageBO.GetProcedureFolderPath(WorkspaceState.CurrentManagerId, AMAState.DebtorID, AMAState.ProcedureID, Nothing)
            ' The extract is saved in the current procedure's folder and named by the short name,
            ' or by the full name when the short name is empty.
            If Not OBVEVO.Common.ExtractFromEGRUL.GenerateExtract(txtINN.Text, txtOgrn.Text, folder, CStr(IIf(String.IsNullOrEmpty(tbShortName.Text), txtFullName.Text, tbShortName.Text))) Then
                Alert.Info(Me, "Для контрагента с указанными данными не найдено информации на ЕГРЮЛ. " & vbCrLf & "Проверьте правильность заполнения полей ОГРН и ИНН.")
            End If
        End If

        ' Statistics are sent whenever the support check passes, including when fields are missing
        ' or no registry data is found.
        CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.BtnCompanyInformation, Nothing)
    End Sub

    ''' <summary>
    ''' With chbCopy checked, each change to the registration region text is mirrored into the
    ''' postal region.
    ''' </summary>
    Private Sub CopyRegionIfChecked(sender As Object, e As EventArgs) Handles cbRegion.TextChanged
        If chbCopy.Checked Then
            cbRegion2.Text = cbRegion.Text
        End If
    End Sub

    Private Sub OnRegionOneChanged(sender As Object, e As EventArgs) Handles cbRegion.SelectedIndexChanged
        If chbCopy.Checked Then
            cbRegion2.Text = cbRegion.Text
        End If
        ' The selection also switches the combo's style, so after choosing an item it stops
        ' accepting free text.
        UpdateRegionDropDownStyle(cbRegion)
    End Sub

    Private Sub OnRegionTwoChanged(sender As Object, e As EventArgs) Handles cbRegion2.SelectedIndexChanged
        UpdateRegionDropDownStyle(cbRegion2)
    End Sub

    ''' <summary>
    ''' With an item selected, the combo is locked to DropDownList so its text matches a list entry.
    ''' With no selection it stays an editable DropDown, whose typed text FillRegionFields then
    ''' tries to resolve.
    ''' </summary>
    Private Sub UpdateRegionDropDownStyle(combo As ComboBox)
        If combo.SelectedIndex <> -1 Then
            combo.DropDownStyle = ComboBoxStyle.DropDownList
        Else
            combo.DropDownStyle = ComboBoxStyle.DropDown
        End If
    End Sub

    Private Sub OnBankWidthResize(sender As Object, e As EventArgs) Handles tbBankBranchName.SizeChanged
        SetBankTextWidth()
    End Sub

#End Region

End Class
End Namespace
