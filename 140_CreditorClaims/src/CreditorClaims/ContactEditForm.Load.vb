' Builds the contact edit form and fills it from a contact row when the form loads. The
' constructors record the contact, the process and the mode (clone, existing, busy or one-tab)
' and, in enterprise mode, look up the project group. The Load handler binds the lookup lists,
' fills every field from the row and then switches to a read-only layout, a new-contact layout or
' loads analytics. ContactCache supplies that row: on first access it either loads the row by
' ContactId or builds a fresh one, copying selected fields from the source contact when cloning.
' IsNew, CloneBindings and IsExistingContact together decide which row is built, which buttons are
' enabled and whether the analytics tab stays. The list bindings must run before PopulateFields,
' because it selects values in those combos.
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.UIBase
Imports GARTARO.Domain
Imports GARTARO.Data.CS.UserPermission
Imports GARTARO.UserPermission
Imports GARTARO.Common.CS

Namespace CreditorClaims
Partial Public Class ContactEditForm
    Inherits Form

    ''' <summary>
    ''' Workspace state of the running application; the constructors use its ManProcId as the
    ''' fallback process when none was given.
    ''' </summary>
    Protected ReadOnly Property AMAState As WorkspaceState
        Get
            ' The controller singleton must implement MainController; otherwise CType throws
            ' InvalidCastException.
            Return CType(AMABaseController.Instance, MainController).AMAState
        End Get
    End Property

    ''' <summary>
    ''' Records the contact and process ids and the clone flag; reserved is accepted but not read
    ''' here. In enterprise mode it resolves the project group, which PopulateFields later checks
    ''' for the create permission. An empty manProcId falls back to the workspace's current process.
    ''' </summary>
    Public Sub New(ByVal contactGuid As Guid, ByVal manProcId As Guid, Optional ByVal clone As Boolean = False, Optional ByVal reserved As Boolean = False)
        Me.New()

        CloneBindings = clone
        ContactId = contactGuid
        ManProcessId = manProcId
        ' A failed lookup is only logged, so the form still opens and _projectGroup keeps whatever
        ' value it had before.
        Try
            If g_IsEnterprise Then
                If manProcId = Guid.Empty Then
                    _projectGroup = ProjectGroupController.Instance().GetByManProcId(AMAState.ManProcId)
                Else
                    _projectGroup = ProjectGroupController.Instance().GetByManProcId(ManProcessId)
                End If
            End If
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Sets IsExistingContact on top of the base overload. That flag makes IsNew true, yet
    ''' ContactCache still loads the stored row instead of building a blank one.
    ''' </summary>
    Public Sub New(ByVal isExisting As Boolean, ByVal contactGuid As Guid, ByVal manProcId As Guid, Optional ByVal clone As Boolean = False, Optional ByVal reserved As Boolean = False)
        Me.New(contactGuid, manProcId, clone, reserved)

        IsExistingContact = isExisting
        Try
            If g_IsEnterprise Then
                If manProcId = Guid.Empty Then
                    _projectGroup = ProjectGroupController.Instance.GetByManProcId(AMAState.ManProcId)
                Else
                    _projectGroup = ProjectGroupController.Instance.GetByManProcId(ManProcessId)
                End If
            End If
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Sets only the default contact type. PopulateFields uses it when the row has no type_id, and
    ''' it decides which entry cmbTypes shows.
    ''' </summary>
    Public Sub New(ByVal contactType As DBCommon.ContactType)
        Me.New()
        _contactType = contactType
        Try
            If g_IsEnterprise Then
                ' ManProcessId is not assigned in this overload, so the lookup uses whatever value
                ' the parameterless constructor left in it, falling back to the workspace process
                ' if that value is empty.
                If ManProcessId = Guid.Empty Then
                    _projectGroup = ProjectGroupController.Instance.GetByManProcId(AMAState.ManProcId)
                Else
                    _projectGroup = ProjectGroupController.Instance.GetByManProcId(ManProcessId)
                End If
            End If
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Opens an existing contact by id. The process comes from ManProcessId as left by the
    ''' parameterless constructor, or else from the workspace.
    ''' </summary>
    Public Sub New(ByVal contactGuid As Guid)
        Me.New()
        ContactId = contactGuid
        Try
            If g_IsEnterprise Then
                If ManProcessId = Guid.Empty Then
                    _projectGroup = ProjectGroupController.Instance.GetByManProcId(AMAState.ManProcId)
                Else
                    _projectGroup = ProjectGroupController.Instance.GetByManProcId(ManProcessId)
                End If
            End If
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
        End Try
    End Sub

    ''' <summary>
    ''' isBusy makes OnFormLoad switch the form to read-only mode once the fields are filled.
    ''' </summary>
    Public Sub New(ByVal contactGuid As Guid, ByVal isBusy As Boolean)
        Me.New(contactGuid)
        _isBusy = isBusy
        Try
            If g_IsEnterprise Then
                If ManProcessId = Guid.Empty Then
                    _projectGroup = ProjectGroupController.Instance.GetByManProcId(AMAState.ManProcId)
                Else
                    _projectGroup = ProjectGroupController.Instance.GetByManProcId(ManProcessId)
                End If
            End If
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Restricts the form to a single tab. Any non-empty loadOption first disables every tab page,
    ''' and only the value "contactInfoTab" re-enables and selects the contact info tab. Any other
    ''' non-empty value leaves all pages disabled, while a null or empty value leaves the tabs
    ''' untouched.
    ''' </summary>
    Public Sub New(ByVal contactGuid As Guid, ByVal loadOption As String)
        Me.New(contactGuid)
        ContactId = contactGuid
        Try
            If g_IsEnterprise Then
                If ManProcessId = Guid.Empty Then
                    _projectGroup = ProjectGroupController.Instance.GetByManProcId(AMAState.ManProcId)
                Else
                    _projectGroup = ProjectGroupController.Instance.GetByManProcId(ManProcessId)
                End If
            End If

            If Not String.IsNullOrEmpty(loadOption) Then
                For Each page As TabPage In Me.tabProps.TabPages
                    page.Enabled = False
                Next
                Select Case loadOption
                    Case "contactInfoTab"
                        Me.tabContactInfo.Enabled = True
                        Me.tabProps.SelectedTab = Me.tabContactInfo
                End Select
            End If
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
        End Try
    End Sub

    ''' <summary>
    ''' True for a blank contact (empty ContactId), for a clone and also for an existing-contact
    ''' edit. Code that must tell a truly new row apart therefore also tests IsExistingContact or
    ''' CloneBindings.
    ''' </summary>
    Public ReadOnly Property IsNew() As Boolean
        Get
            Return (ContactId = Guid.Empty OrElse CloneBindings OrElse IsExistingContact)
        End Get
    End Property

    ''' <summary>
    ''' The order matters. The service-contact check reads ContactCache first, which loads the row.
    ''' The lookup lists are then bound before PopulateFields selects values in them. The busy and
    ''' new checks run last, because they remove the analytics tab that LoadAnalyticsQueries would
    ''' otherwise fill.
    ''' </summary>
    Private Sub OnFormLoad(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.CheckServiceContact()
        Me.CenterToParent()
        ' A contact form opened from another contact form is shifted 50 pixels right and down so
        ' it does not cover its owner exactly.
        If TypeOf Me.Owner Is ContactEditForm Then
            Me.Left = Me.Left + 50
            Me.Top = Me.Top + 50
        End If
        Me.LinkSearchBank.Init(New Lookup.LookupSettings("Выбор банка", _
            New Lookup.LookupFilter() {Lookup.LFilters.ContactsBank}, Lookup.TypeLookup.Lookup), True)
        Me.BindPassportCategories()
        Me.BindRegionLists()
        Me.LoadContactTypes()
        Me.PopulateFields()
        If Me._isBusy Then
            Me.ApplyReadOnlyMode()
            Return
        End If
        ' New, cloned and existing-contact forms get focus on the last name, hide the debtor
        ' bindings and lose the analytics tab. Analytics queries load only for a saved contact
        ' opened normally.
        If Me.IsNew OrElse IsExistingContact Then
            Me.tbLastName.Select()
            Me.DeptorBindingList.Visible = False
            Me.tabProps.TabPages.Remove(Me.tabAnalytics)
            Return
        End If
        Me.LoadAnalyticsQueries()
    End Sub

    ''' <summary>
    ''' Each combo gets its own BindingSource, so the two region lists keep independent current
    ''' positions. Two combos bound to the same source through one BindingContext would change
    ''' selection together.
    ''' </summary>
    Private Sub BindRegionLists()
        Me.cbRegion.DataSource = New BindingSource(RegionAddressDictionary.AllAddressRegion, Nothing)
        Me.cbRegion.DisplayMember = "Name"
        Me.cbRegion.ValueMember = "Code"

        Me.cbRegion2.DataSource = New BindingSource(RegionAddressDictionary.AllAddressRegion, Nothing)
        Me.cbRegion2.DisplayMember = "Name"
        Me.cbRegion2.ValueMember = "Code"
    End Sub

    ''' <summary>
    ''' Refuses to edit one fixed bank contact, recognised by a set last name, a first name of nine
    ''' '0' characters and the bank type. The dialog result is set to None before Close, so the
    ''' caller does not receive OK.
    ''' </summary>
    Private Sub CheckServiceContact()
        Dim contact As ContactDS.ContactRow = ContactCache.Contact(0)
        'Закрываем форму, если это служебный контрагент.
        If (contact.lastname = "НЕИЗВЕСТНЫЙ БАНК" AndAlso contact.firstname = New String("0"c, 9) AndAlso _
            contact.type_id = DBCommon.GetGuid(DBCommon.ContactType.Bank)) Then
            Alert.Info(Me, "Этого конрагента нельзя редактировать, потому что это служебный контрагент.")
            Me.DialogResult = Windows.Forms.DialogResult.None
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Used for a busy contact. Fields become read-only, selectors are disabled, the save and
    ''' action buttons are hidden, Cancel is relabelled as a close button and the analytics tab is
    ''' dropped.
    ''' </summary>
    Private Sub ApplyReadOnlyMode()
        Me.SetFieldsReadOnly()
        Me.DisableControls()
        Me.HideActionButtons()
        Me.btnCancel.Text = "Закрыть"
        Me.tabProps.TabPages.Remove(Me.tabAnalytics)
    End Sub

    ''' <summary>
    ''' Text boxes keep ReadOnly, so their text can still be selected and copied, and several are
    ''' greyed with the Control background to look disabled. The region combos have no ReadOnly
    ''' mode, so they are disabled instead.
    ''' </summary>
    Private Sub SetFieldsReadOnly()
        tbBankBIK.ReadOnly = True
        tbBankBIK.BackColor = SystemColors.Control
        tbBankBranchName.ReadOnly = True
        tbBankKorrschet.ReadOnly = True
        tbBankKorrschet.BackColor = SystemColors.Control
        tbBankLicschet.ReadOnly = True
        tbBankLicschet.BackColor = SystemColors.Control
        tbBankRequisites.ReadOnly = True
        tbBankSchet.ReadOnly = True
        tbBankSchet.BackColor = SystemColors.Control
        txtBIK.ReadOnly = True
        tbDescription.ReadOnly = True
        txtDirector.ReadOnly = True
        tbFirstName.ReadOnly = True
        tbFirstName.BackColor = SystemColors.Control
        txtFullName.ReadOnly = True
        txtFullName.BackColor = SystemColors.Control
        tbShortName.ReadOnly = True
        tbShortName.BackColor = SystemColors.Control
        txtINN.ReadOnly = True
        txtINN.BackColor = SystemColors.Control
        txtKod.ReadOnly = True
        txtKPP.ReadOnly = True
        tbLastName.ReadOnly = True
        tbLastName.BackColor = SystemColors.Control
        tbMiddleName.ReadOnly = True
        tbMiddleName.BackColor = SystemColors.Control
        txtOgrn.ReadOnly = True
        txtOgrn.BackColor = SystemColors.Control
        txtPassportGiven.ReadOnly = True
        txtPassportNumber.ReadOnly = True
        txtPassportNumber.BackColor = SystemColors.Control
        txtPassportSeries.ReadOnly = True
        txtPassportSeries.BackColor = SystemColors.Control
        tbShortName.ReadOnly = True
        tbPostIndex.ReadOnly = True
        tbPostIndex.BackColor = SystemColors.Control
        tbCountry.ReadOnly = True
        tbCountry.BackColor = SystemColors.Control
        cbRegion.Enabled = False
        cbRegion.BackColor = SystemColors.Control
        tbCity.ReadOnly = True
        tbCity.BackColor = SystemColors.Control
        tbAddress.ReadOnly = True
        tbAddress.BackColor = SystemColors.Control
        tbPostIndex2.ReadOnly = True
        tbPostIndex2.BackColor = SystemColors.Control
        tbCountry2.ReadOnly = True
        tbCountry2.BackColor = SystemColors.Control
        cbRegion2.Enabled = False
        cbRegion2.BackColor = SystemColors.Control
        tbCity2.ReadOnly = True
        tbCity2.BackColor = SystemColors.Control
        tbAddress2.ReadOnly = True
        tbAddress2.BackColor = SystemColors.Control
        tbPhoneCode.ReadOnly = True
        tbPhoneNumber.ReadOnly = True
        tbEmail.ReadOnly = True
        tbFax.ReadOnly = True
        tbMobile.ReadOnly = True
        LinkSearchBank.txtText.ReadOnly = True
    End Sub

    ''' <summary>
    ''' Turns off the controls that would change data or open other editors: checkboxes, copy links,
    ''' bank links, the type selector and the radio groups.
    ''' </summary>
    Private Sub DisableControls()
        cbIsAccredited.Enabled = False
        cbPassport.Enabled = False
        chbCopy.Enabled = False
        chLinkCurrentDebtor.Enabled = False
        lnkCopyFullPostAddress.Enabled = False
        lnkCopyFullRegAddress.Enabled = False
        LinkSearchBank.lnkOpen.Enabled = False
        lnkBank.Enabled = False
        DeptorBindingList.Enabled = False
        cmbTypes.Enabled = False
        rbBankNotStructured.Enabled = False
        rbBankStructured.Enabled = False
        rMale.Enabled = False
        rFemale.Enabled = False
    End Sub

    ''' <summary>
    ''' These buttons are hidden rather than disabled, so the read-only form shows no save or
    ''' request actions.
    ''' </summary>
    Private Sub HideActionButtons()
        btnExtractFromEGRUL.Visible = False
        btnFill.Visible = False
        btnOk.Visible = False
        btnPrint.Visible = False
        btnCreateAnalyticsRequest.Visible = False
    End Sub

    ''' <summary>
    ''' Loads the contact once and caches it in ContactData, so later reads return the same dataset
    ''' and edits made to the row persist. A blank contact, or a clone that is not an
    ''' existing-contact edit, gets a new row in a new dataset; otherwise the row is loaded by
    ''' ContactId. Callers read row 0, so they rely on the dataset holding at least one row.
    ''' </summary>
    Public ReadOnly Property ContactCache() As ContactDS
        Get
            If ContactData Is Nothing Then
                If IsNew AndAlso Not IsExistingContact Then
                    ContactData = New ContactDS()
                    Dim newRow As ContactDS.ContactRow = ContactBO.NewContactRow(ContactData)
                    ' When cloning, ContactId still holds the source contact's id. The source is
                    ' read from the database and only selected fields are copied into the new row.
                    If CloneBindings Then
                        Dim sourceRow As ContactDS.ContactRow = ContactBO.GetById(ContactId, Nothing).Contact(0)
                        Me.CopyContactFields(sourceRow, newRow)
                    End If
                    ContactData.Contact.AddContactRow(newRow)
                Else
                    ContactData = ContactBO.GetById(ContactId, Nothing)
                End If
            End If
            Return ContactData
        End Get
    End Property

    ''' <summary>
    ''' Returns ContactId as it currently stands. For a clone this is still the source contact's id
    ''' unless something else reassigns it.
    ''' </summary>
    Public ReadOnly Property NewContactID() As Guid
        Get
            Return ContactId
        End Get
    End Property

    ''' <summary>
    ''' Copies the contact type, postal index, region name, city, phone code, accreditation and bank
    ''' details. Names, tax ids, passport data, the street addresses, the second address and contact
    ''' channels are not copied, so the clone starts with those fields empty.
    ''' </summary>
    Private Sub CopyContactFields(ByVal source As ContactDS.ContactRow, ByVal target As ContactDS.ContactRow)
        target.type_id = source.type_id
        target.post_index = source.post_index
        target.region1 = source.region1
        target.city = source.city
        target.phone_code = source.phone_code
        target.isAccredited = source.isAccredited
        target.bank_name = source.bank_name
        target.bank_bik = source.bank_bik
        target.bank_korrschet = source.bank_korrschet
        target.bank_schet = source.bank_schet
        target.bank_branch_name = source.bank_branch_name
        target.bank_is_structured = source.bank_is_structured
        target.bank_licschet = source.bank_licschet
        target.bank_requisites = source.bank_requisites
    End Sub

    ''' <summary>
    ''' Wraps each stored contact type in a ContactType2 and binds the list to cmbTypes.
    ''' PopulateFields then looks up the selected type in _contactList by TypeId.
    ''' </summary>
    Private Sub LoadContactTypes()
        Dim contactTypes As ContactTypeDS = ContactTypeBO.GetAll
        For Each contact As ContactTypeDS.ContactTypeRow In contactTypes.ContactType
            With contact
                Me._contactList.Add(New ContactType2(.type_id, .name, .person, _
                .company, .judg, .press, .other, .bank, .tax, _
                .commissioner, .selfcontrol))
            End With
        Next
        Me.cmbTypes.DataSource = Me._contactList
    End Sub

    ''' <summary>
    ''' Copies the cached contact row into the controls and then sets enablement, visibility and
    ''' window height from the contact's state and type.
    ''' </summary>
    Private Sub PopulateFields()
        Dim contactFilter As ContactFilter = Nothing
        contactFilter = New ContactFilter(contactFilter)
        contactFilter._contact = ContactCache.Contact(0)
        ' The row's own type_id overrides the default type given to the constructor. For example,
        ' a row stored as a bank shows the bank type even if the form was opened with another
        ' type.
        Dim typeId As Guid = DBCommon.GetGuid(_contactType)
        If Not contactFilter._contact.Istype_idNull() Then
            typeId = contactFilter._contact.type_id
        End If
        Dim selectedType As ContactType2 = Nothing
        ' Selects the matching type and stops. Each non-matching item resets the selection to the
        ' first entry, so with no match the combo shows the first type while selectedType is left
        ' holding the last item in the list. With an empty list selectedType stays Nothing.
        For Each selectedType In Me._contactList
            If selectedType.TypeId = typeId Then
                Me.cmbTypes.SelectedItem = selectedType
                Exit For
            End If
            Me.cmbTypes.SelectedIndex = 0
        Next

        ' The link-to-current-debtor option appears only for a blank new contact when a debtor is
        ' set. Tag stores that initial visibility.
        Me.chLinkCurrentDebtor.Visible = IsNew And Not CloneBindings And Not (DebtorId = Guid.Empty)
        Me.chLinkCurrentDebtor.Tag = Me.chLinkCurrentDebtor.Visible
        ' IIf evaluates both of its arguments, so GetFullName is called even for a new contact,
        ' although only the "new contact" caption is shown.
        Me.Text = "Свойства контрагента — " & IIf(IsNew AndAlso Not IsExistingContact, "Новый контрагент", ContactBO.GetFullName(contactFilter._contact)).ToString()
        ' Printing and analytics requests need a contact that already exists and is not opened as
        ' an existing-contact edit.
        Me.btnPrint.Enabled = Not IsNew AndAlso Not IsExistingContact
        Me.btnCreateAnalyticsRequest.Enabled = Not IsNew AndAlso Not IsExistingContact
        Me.txtINN.Text = DBCommon.StringDBValue(contactFilter._contact, "inn", DBCommon.DBTypeEnum.String)
        Me.tbLastName.Text = DBCommon.StringDBValue(contactFilter._contact, "lastname", DBCommon.DBTypeEnum.String)
        Me.tbFirstName.Text = DBCommon.StringDBValue(contactFilter._contact, "firstname", DBCommon.DBTypeEnum.String)
        Me.tbMiddleName.Text = DBCommon.StringDBValue(contactFilter._contact, "middlename", DBCommon.DBTypeEnum.String)
        Me.tbShortName.Text = DBCommon.StringDBValue(contactFilter._contact, "shortname", DBCommon.DBTypeEnum.String)
        ' The full-name field is filled from the lastname column, the same source as tbLastName.
        Me.txtFullName.Text = DBCommon.StringDBValue(contactFilter._contact, "lastname", DBCommon.DBTypeEnum.String)
        ' For some types the name columns also hold codes: middlename feeds txtKod and firstname
        ' feeds txtBIK. UsesFirstName runs afterwards, so if both flags are true txtKod ends up
        ' showing firstname.
        If selectedType.UsesNameParts Then
            Me.txtKod.Text = DBCommon.StringDBValue(contactFilter._contact, "middlename", DBCommon.DBTypeEnum.String)
            Me.txtBIK.Text = DBCommon.StringDBValue(contactFilter._contact, "firstname", DBCommon.DBTypeEnum.String)
        End If
        If selectedType.UsesFirstName Then
            Me.txtKod.Text = DBCommon.StringDBValue(contactFilter._contact, "firstname", DBCommon.DBTypeEnum.String)
        End If
        ' A true sex value selects the male option, and anything else selects female.
        If contactFilter._contact.sex Then
            Me.rMale.Checked = True
        Else
            Me.rFemale.Checked = True
        End If
        Me.tbPostIndex.Text = DBCommon.StringDBValue(contactFilter._contact, "post_index", DBCommon.DBTypeEnum.String)
        ' Null region columns become an empty name and code 0, and SetRegionCombo then decides how
        ' to show them.
        Dim regionName As String = String.Empty
        If Not contactFilter._contact.Isregion1Null() Then
            regionName = contactFilter._contact.region1
        End If
        Dim regionCode As Integer = 0
        If Not contactFilter._contact.Isid_regionNull() Then
            regionCode = contactFilter._contact.id_region
        End If
        Me.SetRegionCombo(Me.cbRegion, regionName, regionCode)
        Me.tbCity.Text = DBCommon.StringDBValue(contactFilter._contact, "city", DBCommon.DBTypeEnum.String)
        Me.tbAddress.Text = DBCommon.StringDBValue(contactFilter._contact, "a_address", DBCommon.DBTypeEnum.String)
        Me.tbCountry.Text = DBCommon.StringDBValue(contactFilter._contact, "country", DBCommon.DBTypeEnum.String)
        Me.tbCountry2.Text = DBCommon.StringDBValue(contactFilter._contact, "country2", DBCommon.DBTypeEnum.String)
        Me.tbDescription.Text = DBCommon.StringDBValue(contactFilter._contact, "description", DBCommon.DBTypeEnum.String)
        Me.tbPostIndex2.Text = DBCommon.StringDBValue(contactFilter._contact, "post_index2", DBCommon.DBTypeEnum.String)
        Dim postalRegionName As String = String.Empty
        If Not contactFilter._contact.Isregion2Null() Then
            postalRegionName = contactFilter._contact.region2
        End If
        Dim postalRegionCode As Integer = 0
        If Not contactFilter._contact.Isid_region_postalNull() Then
            postalRegionCode = contactFilter._contact.id_region_postal
        End If
        Me.SetRegionCombo(Me.cbRegion2, postalRegionName, postalRegionCode)
        Me.tbCity2.Text = DBCommon.StringDBValue(contactFilter._contact, "city2", DBCommon.DBTypeEnum.String)
        Me.tbAddress2.Text = DBCommon.StringDBValue(contactFilter._contact, "a_address2", DBCommon.DBTypeEnum.String)
        Me.txtKPP.Text = DBCommon.StringDBValue(contactFilter._contact, "kpp", DBCommon.DBTypeEnum.String)
        Me.txtOgrn.Text = DBCommon.StringDBValue(contactFilter._contact, "ogrn", DBCommon.DBTypeEnum.String)
        ' The bank link first takes the stored account id and bank name. If the linked bank
        ' contact exists, its id and lastname replace both below.
        Me.LinkSearchBank.txtText.Tag = DBCommon.GuidDBValue(contactFilter._contact, "account_contact_id")
        Me.LinkSearchBank.txtText.Text = DBCommon.StringDBValue(contactFilter._contact, "bank_name", DBCommon.DBTypeEnum.String)
        Me.tbBankBIK.Text = DBCommon.StringDBValue(contactFilter._contact, "bank_bik", DBCommon.DBTypeEnum.String)
        Me.tbBankKorrschet.Text = DBCommon.StringDBValue(contactFilter._contact, "bank_korrschet", DBCommon.DBTypeEnum.String)
        Me.tbBankSchet.Text = DBCommon.StringDBValue(contactFilter._contact, "bank_schet", DBCommon.DBTypeEnum.String)
        Me.txtPassportSeries.Text = DBCommon.StringDBValue(contactFilter._contact, "passport_series", DBCommon.DBTypeEnum.String)
        Me.txtPassportNumber.Text = DBCommon.StringDBValue(contactFilter._contact, "passport_number", DBCommon.DBTypeEnum.String)
        Me.txtPassportGiven.Text = DBCommon.StringDBValue(contactFilter._contact, "passport_given", DBCommon.DBTypeEnum.String)
        Me.txtDirector.Text = DBCommon.StringDBValue(contactFilter._contact, "director", DBCommon.DBTypeEnum.String)
        Me.tbPhoneCode.Text = DBCommon.StringDBValue(contactFilter._contact, "phone_code", DBCommon.DBTypeEnum.String)
        Me.tbPhoneNumber.Text = DBCommon.StringDBValue(contactFilter._contact, "phone", DBCommon.DBTypeEnum.String)
        Me.tbFax.Text = DBCommon.StringDBValue(contactFilter._contact, "fax", DBCommon.DBTypeEnum.String)
        Me.tbMobile.Text = DBCommon.StringDBValue(contactFilter._contact, "celphone", DBCommon.DBTypeEnum.String)
        Me.tbEmail.Text = DBCommon.StringDBValue(contactFilter._contact, "email", DBCommon.DBTypeEnum.String)
        Dim accredited As String
        Dim passportCategories As KeyValue()
        If Not contactFilter._contact.Isaccount_contact_idNull() Then
            Dim bankData As ContactDS = ContactBO.GetById(contactFilter._contact.account_contact_id, Nothing)
            If bankData.Contact.Count > 0 Then
                Me.LinkSearchBank.txtText.Tag = bankData.Contact(0).contact_id
                Me.LinkSearchBank.txtText.Text = bankData.Contact(0).lastname
            End If
        End If
        ' A blank new contact defaults to structured bank details. Otherwise the stored flag picks
        ' the mode, and only the fields of that mode are filled: branch name and account number,
        ' or the free-text requisites.
        If IsNew AndAlso Not CloneBindings AndAlso Not IsExistingContact Then
            Me.rbBankStructured.Checked = True
        Else
            Me.rbBankStructured.Checked = DBCommon.BoolDBValue(contactFilter._contact, "bank_is_structured")
            Me.rbBankNotStructured.Checked = Not Me.rbBankStructured.Checked
            If Me.rbBankStructured.Checked Then
                Me.tbBankBranchName.Text = DBCommon.StringDBValue(contactFilter._contact, "bank_branch_name", DBCommon.DBTypeEnum.String)
                Me.tbBankLicschet.Text = DBCommon.StringDBValue(contactFilter._contact, "bank_licschet", DBCommon.DBTypeEnum.String)
            Else
                Me.tbBankRequisites.Text = DBCommon.StringDBValue(contactFilter._contact, "bank_requisites", DBCommon.DBTypeEnum.String)
            End If
        End If
        ' The flag is read as text, so a null value gives an empty string and an unchecked box.
        ' Otherwise CBool parses the text, for example "True" gives checked.
        accredited = DBCommon.StringDBValue(contactFilter._contact, "isAccredited", DBCommon.DBTypeEnum.Boolean)
        If accredited = String.Empty Then
            Me.cbIsAccredited.Checked = False
        Else
            Me.cbIsAccredited.Checked = CBool(accredited)
        End If
        passportCategories = AccountCategory.PassportCategories.Cast(Of KeyValue)().ToArray()
        ' The stored passport category is used only when it is set, is not empty and matches one
        ' of the known categories. Otherwise the default passport category is selected.
        If Not contactFilter._contact.Ispassport_idNull() AndAlso Not (contactFilter._contact.passport_id = Guid.Empty) AndAlso passportCategories.Any(AddressOf contactFilter.MatchesPassport) Then
            Me.cbPassport.SelectedValue = contactFilter._contact.passport_id
        Else
            Me.cbPassport.SelectedValue = AccountCategoryBO.PassportID
        End If
        Me.chLinkCurrentDebtor.Visible = IsNew And Not CloneBindings And Not (DebtorId = Guid.Empty)
        Me.chLinkCurrentDebtor.Tag = Me.chLinkCurrentDebtor.Visible
        Me.ShowDeptorBindings()
        Me.UpdateAccreditedState()
        Me.UpdatePassportVisibility()
        ' The copy-address box is checked when both addresses already match, so this runs after
        ' both address sets are filled.
        Me.chbCopy.Checked = AreAddressesEqual()
        ' The bank link is enabled only when the tag holds a non-empty Guid.
        Me.lnkBank.Enabled = Me.LinkSearchBank.txtText.Tag IsNot Nothing AndAlso Not (CType(Me.LinkSearchBank.txtText.Tag, Guid) = Guid.Empty)
        ' Shrinks the form by 70 logical pixels scaled to the screen DPI: 70 pixels at 96 DPI, or
        ' 144/96*70 = 105 pixels at 144 DPI. Each call shrinks the form again.
        Using g As Graphics = Me.CreateGraphics()
            Me.Height = Me.Height - CInt(g.DpiX / 96.0F * 70.0F)
        End Using
        _hasAccess = True
        ' Persons get neither the analytics request button nor the registry extract button.
        If typeId = DBCommon.GetGuid(DBCommon.ContactType.Person) Then
            Me.btnCreateAnalyticsRequest.Visible = False
            Me.btnExtractFromEGRUL.Visible = False
        End If
        ' OK and the registry extract button both start enabled only when the loaded data passes
        ' ValidateForm.
        Me.btnOk.Enabled = ValidateForm()
        Me.btnExtractFromEGRUL.Enabled = Me.btnOk.Enabled
        Try
            ' In enterprise mode a user without the create operation on the project group cannot
            ' change debtor bindings. If the check throws, the error is logged and the list stays
            ' as it was.
            If g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Create) Then
                Me.DeptorBindingList.Enabled = False
            End If
        Catch ex As Exception
            _log.Error("Произошла ошибка проверки прав доступа при создании контрагента", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Shows a region either as a list selection or as free text. A code with a known region
    ''' selects the list item by its two-digit code, for example 7 becomes "07", and locks the combo
    ''' to the list. Otherwise the name is looked up to get a code. If that fails, the combo stays
    ''' editable and shows the stored name as typed text.
    ''' </summary>
    Private Sub SetRegionCombo(ByVal combo As ComboBox, ByVal regionName As String, ByVal regionCode As Integer)
        combo.SuspendLayout()
        If Not String.IsNullOrEmpty(RegionAddressHelper.RegionByCode(regionCode)) Then
            combo.DropDownStyle = ComboBoxStyle.DropDownList
            combo.SelectedValue = String.Format("{0:00}", regionCode)
        Else
            combo.DropDownStyle = ComboBoxStyle.DropDown
            Dim code As String = RegionAddressHelper.CodeByRegion(regionName, False)
            If Not String.IsNullOrEmpty(code) Then
                combo.DropDownStyle = ComboBoxStyle.DropDownList
                ' The code here is already a string, and a numeric format has no effect on a
                ' String argument, so the lookup's code text is used as returned.
                combo.SelectedValue = String.Format("{0:00}", code)
            Else
                combo.SelectedValue = regionName
                combo.Text = regionName
            End If
        End If
        combo.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Compares the two addresses field by field on their displayed text; regions are compared by
    ''' combo text rather than by code.
    ''' </summary>
    Private Function AreAddressesEqual() As Boolean
        Return tbPostIndex2.Text = tbPostIndex.Text AndAlso cbRegion2.Text = cbRegion.Text AndAlso tbCity2.Text = tbCity.Text AndAlso tbAddress2.Text = tbAddress.Text AndAlso tbCountry2.Text = tbCountry.Text
    End Function

End Class

End Namespace
