' Defines lookup lists, each a LookupFilterBase subclass that fixes a title, a column layout and
' whether new objects may be created, then supplies rows through LoadData and a creation dialog
' through CreateDialogNewObject. Most LoadData overrides call LoadContextIds first, and the ones
' that filter by context then read ManProcId or DeptorID. ContactList2 and CreditOrganizationList
' also turn a contact found through Analytics into a stored Contact row. They resolve it, copy and
' trim its fields, save and journal it, and may open ContactEditForm, deleting the stored row
' again if that dialog is not confirmed with OK.
Namespace ManagerProcedureForms
  ''' <summary>
  ''' Lists buildings for the current ManProcId, sorted ascending by name; only the name column has
  ''' a caption, and the postal and address columns pass an empty one.
  ''' </summary>
  Public Class BuildingObjectList
    Inherits LookupFilterBase
    Public Sub New()
      MyBase.New()

      Me.IsCreateNewObject = True
      Me.Title = "Объекты строительства"
      Me.Columns = {
        New OBVEVO.Common.CS.UI.Grids.ColumnInfo("name", "Наименование", 100,
          True, True, , Xceed.Grid.SortDirection.Ascending), _
        New OBVEVO.Common.CS.UI.Grids.ColumnInfo("post_index", String.Empty, 100, True), _
        New OBVEVO.Common.CS.UI.Grids.ColumnInfo("province", String.Empty, 100, True), _
        New OBVEVO.Common.CS.UI.Grids.ColumnInfo("city", String.Empty, 100, True), _
        New OBVEVO.Common.CS.UI.Grids.ColumnInfo("address", String.Empty, 100, True)}
    End Sub
    ''' <summary>
    ''' LoadContextIds runs before ManProcId is read; the Building table of the fetched dataset
    ''' becomes the grid source.
    ''' </summary>
    Public Overrides Function LoadData() As System.Data.DataTable
      Me.LoadContextIds()
      Return OBVEVO.Data.BO.BuildingBO.GetByManProc(Me.ManProcId).Building
    End Function

    Public Overrides Function CreateDialogNewObject() As System.Windows.Forms.Form
      Return New BuildingPropertiesForm(Me.ManProcId, Guid.Empty)
    End Function

  End Class
  ''' <summary>
  ''' Lists account categories of one caller-given type; the same type string goes both to the query
  ''' and to NewKindForm.
  ''' </summary>
  Public Class AccountCategoryList
    Inherits LookupFilterBase
    ''' <summary>
    ''' Category type filter, set only in the constructor.
    ''' </summary>
    Dim type As String

    Public Sub New(ByVal _Title As String, ByVal _type As String)
      MyBase.New()

      Me.IsCreateNewObject = True
      Me.type = _type
      Me.Title = _Title
      Me.Columns = {New OBVEVO.Common.CS.UI.Grids.ColumnInfo("category_name", "Наименование", 100, True, True, , _
          Xceed.Grid.SortDirection.Ascending)}
    End Sub
    ''' <summary>
    ''' Unlike most lists here it does not call LoadContextIds, because its rows depend only on
    ''' type.
    ''' </summary>
    Public Overrides Function LoadData() As System.Data.DataTable
      Return OBVEVO.Data.BO.AccountCategoryBO.GetByType(type).AccountCategory
    End Function

    Public Overrides Function CreateDialogNewObject() As System.Windows.Forms.Form
      ' Passes False as the second NewKindForm argument, whereas CommitmentTypeList passes its
      ' forConfig flag there.
      Return New NewKindForm(type, False)
    End Function
  End Class

  ''' <summary>
  ''' Lists the current debtor's accounts with the bank name sorted ascending, the account number
  ''' and a Boolean is_active column.
  ''' </summary>
  Public Class BankAccountList
    Inherits LookupFilterBase
    Public Sub New()
      MyBase.New()

      Me.IsCreateNewObject = True
      Me.Title = "Банковские счета"
      Me.Columns = {
        New OBVEVO.Common.CS.UI.Grids.ColumnInfo("bank_fullname", "Банк", 350, True, True, ,
          Xceed.Grid.SortDirection.Ascending), _
        New OBVEVO.Common.CS.UI.Grids.ColumnInfo("account", "Расчетный счет", 230, True, True), _
        New OBVEVO.Common.CS.UI.Grids.ColumnInfo("is_active", "Основной", 50, True, True,
          OBVEVO.Common.CS.UI.Grids.GridColumnTypes.Boolean)}
    End Sub
    Public Overrides Function LoadData() As System.Data.DataTable
      Me.LoadContextIds()
      ' LoadContextIds runs first and DeptorID is read after it; the DeptorAccount table of the
      ' result is the grid source.
      Return OBVEVO.Data.BO.DeptorAccountBO.GetByDeptorId(Me.DeptorID).DeptorAccount
    End Function
    Public Overrides Function CreateDialogNewObject() As System.Windows.Forms.Form
      Dim bridge As New DebtorAccountBridge
      ' The debtor and procedure ids come from the MainController's AMAState, not from the
      ' inherited DeptorID and ManProcId that LoadData uses; CType throws InvalidCastException if
      ' the controller instance is not a MainController.
      Dim DebtorId As Guid = CType(OBVEVO.UIBase.AMABaseController.Instance, MainController).AMAState.DebtorID
      Dim ManProcId As Guid = CType(OBVEVO.UIBase.AMABaseController.Instance, MainController).AMAState.ManProcId
      ' The debtor's existing accounts are loaded as a dataset and handed to the form together
      ' with the bridge, the license id, the workspace MaxSupportDate and the current user id.
      Dim DeptorAccountDS As OBVEVO.Data.DeptorAccountDS = OBVEVO.Data.BO.DeptorAccountBO.GetByDeptorId(DebtorId)
      Return New GARTARO.Data.CS.Debtor.Forms.FormDebtorAccount(LicenseManager2.CurrentLicense.license_id,
                                                                CreditorClaims.WorkspaceState.MaxSupportDate, bridge, DeptorAccountDS, ManProcId, DebtorId,
                                                                CreditorClaims.WorkspaceState.CurrentUser.Id, True, False, False)
    End Function

  End Class

  ''' <summary>
  ''' Contact lookup with Analytics search enabled; it can open an empty ContactEditForm or create
  ''' contacts from Analytics results.
  ''' </summary>
  Public Class ContactList2
    Inherits LookupFilterBase
    Public Sub New()
      MyBase.New()
      Me.Title = "Заполнение первичных данных"
      Me.IsCreateNewObject = True
      ' Enables Analytics search without setting CategorySearch, unlike CreditOrganizationList.
      Analytics.SearchInAnalytics = True
      Me.Columns = {
        New OBVEVO.Common.CS.UI.Grids.ColumnInfo("ContactFullName", "Наименование", 100, True, True, ,
                                                  Xceed.Grid.SortDirection.Ascending), New OBVEVO.Common.CS.UI.Grids.ColumnInfo("post_index", String.Empty, 100, True), _
        New OBVEVO.Common.CS.UI.Grids.ColumnInfo("region1", String.Empty, 100, True), _
        New OBVEVO.Common.CS.UI.Grids.ColumnInfo("city", String.Empty, 100, True), _
        New OBVEVO.Common.CS.UI.Grids.ColumnInfo("a_address", String.Empty, 100, True), _
        New OBVEVO.Common.CS.UI.Grids.ColumnInfo("inn", String.Empty, 100, True), _
        New OBVEVO.Common.CS.UI.Grids.ColumnInfo("ogrn", String.Empty, 100, True), _
        New OBVEVO.Common.CS.UI.Grids.ColumnInfo("post_index2", String.Empty, 100, True), _
        New OBVEVO.Common.CS.UI.Grids.ColumnInfo("region2", String.Empty, 100, True), _
        New OBVEVO.Common.CS.UI.Grids.ColumnInfo("city2", String.Empty, 100, True), _
        New OBVEVO.Common.CS.UI.Grids.ColumnInfo("a_address2", String.Empty, 100, True), _
        New OBVEVO.Common.CS.UI.Grids.ColumnInfo("lastname", String.Empty, 100, True), _
        New OBVEVO.Common.CS.UI.Grids.ColumnInfo("firstname", String.Empty, 100, True), _
        New OBVEVO.Common.CS.UI.Grids.ColumnInfo("middlename", String.Empty, 100, True)}
    End Sub

    Public Overrides Function CreateDialogNewObject() As System.Windows.Forms.Form
      Return New ContactEditForm
    End Function

    ''' <summary>
    ''' Returns the saved Contact row, or Nothing when ResolveContact yields Nothing or the
    ''' follow-up editor is not closed with OK. The editor opens only when showEditor and
    ''' editAfterCreate are both True; otherwise the row is returned right after saving.
    ''' </summary>
    Public Overrides Function _
      CreateDialogNewObjectOfAnalytics(
        ByVal contact As OBVEVO.Analytics.Serialization.ContactLite,
        ByVal editAfterCreate As Boolean,
        Optional ByVal showEditor As Boolean = True) As DataRow
      Dim _contactFull As OBVEVO.Analytics.Serialization.ContactFull = ResolveContact(contact)
      If Not IsNothing(_contactFull) Then
        ' A fresh ContactDS is used, so the Create, log and delete calls below all work on this
        ' one dataset.
        Dim OrgDeptorDs As New OBVEVO.Data.ContactDS
        Dim OrgDeptor As OBVEVO.Data.ContactDS.ContactRow =
            OBVEVO.Data.BO.ContactBO.NewContactRow(OrgDeptorDs)
        OrgDeptor.email = _contactFull.email
        OrgDeptor.fax = _contactFull.fax
        OrgDeptor.fulladdress = _contactFull.address
        OrgDeptor.inn = _contactFull.inn
        OrgDeptor.director = _contactFull.fio
        ' A non-empty kpp shorter than 7 characters is stored as empty, while longer values and
        ' null or empty ones are copied as they are. Example: a 5-character kpp becomes empty and
        ' a 9-character one is kept.
        If Not String.IsNullOrEmpty(_contactFull.kpp) AndAlso
           _contactFull.kpp.Length < 7 Then
          OrgDeptor.kpp = String.Empty
        Else
          OrgDeptor.kpp = _contactFull.kpp
        End If
        OrgDeptor.ogrn = _contactFull.ogrn
        OrgDeptor.phone = _contactFull.phone
        ' Title and short title are cut to their first 255 characters, so a 300-character title is
        ' stored as its first 255; a null or empty value passes through unchanged.
        If Not String.IsNullOrEmpty(_contactFull.title) AndAlso
           _contactFull.title.Length > 255 Then
          OrgDeptor.lastname = _contactFull.title.Substring(0, 255)
        Else
          OrgDeptor.lastname = _contactFull.title
        End If
        If Not String.IsNullOrEmpty(_contactFull.stitle) AndAlso
           _contactFull.stitle.Length > 255 Then
          OrgDeptor.shortname = _contactFull.stitle.Substring(0, 255)
        Else
          OrgDeptor.shortname = _contactFull.stitle
        End If
        ' ContactFullName takes the untruncated title, so it can be longer than lastname.
        OrgDeptor.ContactFullName = _contactFull.title
        SplitAddresses(_contactFull, OrgDeptor.post_index, OrgDeptor.region1, OrgDeptor.city, OrgDeptor.a_address,
                          OrgDeptor.post_index2, OrgDeptor.region2, OrgDeptor.city2, OrgDeptor.a_address2)

        ' Contacts created from this list are typed as companies.
        OrgDeptor.type_id = OBVEVO.Data.DBCommon.GetGuid(OBVEVO.Data.DBCommon.ContactType.Company)
        OrgDeptorDs.Contact.AddContactRow(OrgDeptor)
        ' The contact is saved and journaled before any editor opens, because ContactEditForm is
        ' given the contact_id of an already stored contact. Cancelling that dialog therefore
        ' deletes the stored contact again.
        OBVEVO.Data.BO.ContactBO.Create(OrgDeptorDs)
        ' Creation is journaled with the procedure id from AMAState, while the editor and the
        ' delete log below use the inherited ManProcId.
        ContactController.AddLogsForDataSet(OrgDeptorDs, "Создана запись ", CType(OBVEVO.UIBase.AMABaseController.Instance, MainController).AMAState.ManProcId)
        If showEditor = True AndAlso
           editAfterCreate = True Then
          If (New ContactEditForm(
            True, OrgDeptor.contact_id, ManProcId, False, False)).ShowDialog = Windows.Forms.DialogResult.OK Then
            Return OrgDeptor
          Else
            ' The deletion after a cancelled editor is logged against the same dataset that
            ' recorded the creation.
            OBVEVO.Data.BO.ContactBO.Delete(OrgDeptor.contact_id)
            ContactController.AddLogsForDataSet(OrgDeptorDs, "Удалена запись ", ManProcId)
            Return Nothing
          End If
        Else
          Return OrgDeptor
        End If
      Else
        Return Nothing
      End If
    End Function


  End Class
  ''' <summary>
  ''' Lists the Contact table that GetBankWithoutAccount returns for the current DeptorID, narrows
  ''' Analytics search to banks, and creates bank contacts.
  ''' </summary>
  Public Class CreditOrganizationList
    Inherits LookupFilterBase
    Public Sub New()
      MyBase.New()
      Me.Title = "Кредитные организации"
      Me.IsCreateNewObject = True
      ' CategorySearch takes the name of the Банки enum value as a string.
      Analytics.CategorySearch = OBVEVO.Data.DBCommon.AnalyticsSearchCategories.Банки.ToString
      Analytics.SearchInAnalytics = True
      Me.Columns = {
        New OBVEVO.Common.CS.UI.Grids.ColumnInfo("ContactFullName", "Наименование", 100, True, True, ,
                                                  Xceed.Grid.SortDirection.Ascending), New OBVEVO.Common.CS.UI.Grids.ColumnInfo("post_index", String.Empty, 100, True), _
        New OBVEVO.Common.CS.UI.Grids.ColumnInfo("region1", String.Empty, 100, True), _
        New OBVEVO.Common.CS.UI.Grids.ColumnInfo("city", String.Empty, 100, True), _
        New OBVEVO.Common.CS.UI.Grids.ColumnInfo("a_address", String.Empty, 100, True), _
        New OBVEVO.Common.CS.UI.Grids.ColumnInfo("inn", String.Empty, 100, True), _
        New OBVEVO.Common.CS.UI.Grids.ColumnInfo("ogrn", String.Empty, 100, True), _
        New OBVEVO.Common.CS.UI.Grids.ColumnInfo("post_index2", String.Empty, 100, True), _
        New OBVEVO.Common.CS.UI.Grids.ColumnInfo("region2", String.Empty, 100, True), _
        New OBVEVO.Common.CS.UI.Grids.ColumnInfo("city2", String.Empty, 100, True), _
        New OBVEVO.Common.CS.UI.Grids.ColumnInfo("a_address2", String.Empty, 100, True), _
        New OBVEVO.Common.CS.UI.Grids.ColumnInfo("lastname", String.Empty, 100, True), _
        New OBVEVO.Common.CS.UI.Grids.ColumnInfo("firstname", String.Empty, 100, True), _
        New OBVEVO.Common.CS.UI.Grids.ColumnInfo("middlename", String.Empty, 100, True)}
    End Sub
    Public Overrides Function LoadData() As System.Data.DataTable
      Me.LoadContextIds()
      ' DeptorID is read after LoadContextIds, and the Contact table of the result is bound to the
      ' grid.
      Return OBVEVO.Data.BO.ContactBO.GetBankWithoutAccount(Me.DeptorID).Contact
    End Function

    Public Overrides Function CreateDialogNewObject() As System.Windows.Forms.Form
      Return New ContactEditForm(OBVEVO.Data.DBCommon.ContactType.Bank)
    End Function

    ''' <summary>
    ''' Differs from ContactList2's version in three ways. The bank name comes from the short title
    ''' when present, bank_korrschet and bank_bik go into middlename and firstname, and the editor
    ''' is forced when the name or bank_bik is missing.
    ''' </summary>
    Public Overrides Function _
      CreateDialogNewObjectOfAnalytics _
      (ByVal contact As OBVEVO.Analytics.Serialization.ContactLite, ByVal editAfterCreate As Boolean, Optional ByVal showEditor As Boolean = True) _
      As DataRow
      Dim _contactFull As OBVEVO.Analytics.Serialization.ContactFull = ResolveContact(contact)
      If Not IsNothing(_contactFull) Then
        Dim setAddress As Boolean = False
        Dim ds As New OBVEVO.Data.ContactDS
        Dim Bank As OBVEVO.Data.ContactDS.ContactRow =
          OBVEVO.Data.BO.ContactBO.NewContactRow(ds)
        Bank.email = _contactFull.email
        Bank.fax = _contactFull.fax
        Bank.fulladdress = _contactFull.address

        Bank.inn = _contactFull.inn
        Bank.director = _contactFull.fio
        If Not String.IsNullOrEmpty(_contactFull.kpp) AndAlso
           _contactFull.kpp.Length < 7 Then
          Bank.kpp = String.Empty
        Else
          Bank.kpp = _contactFull.kpp
        End If

        Bank.ogrn = _contactFull.ogrn
        Bank.phone = _contactFull.phone
        SplitAddresses(_contactFull, Bank.post_index, Bank.region1, Bank.city, Bank.a_address,
                          Bank.post_index2, Bank.region2, Bank.city2, Bank.a_address2)

        ' Rows from this list are typed as banks, the same type CreateDialogNewObject passes to
        ' ContactEditForm.
        Bank.type_id = OBVEVO.Data.DBCommon.GetGuid(OBVEVO.Data.DBCommon.ContactType.Bank)
        ' A non-empty stitle wins over title, and an empty one falls back to title; no
        ' 255-character trim is applied here, unlike ContactList2.
        Dim lastname As String
        If String.IsNullOrEmpty(_contactFull.stitle) Then
          lastname = _contactFull.title
        Else
          lastname = _contactFull.stitle
        End If
        Bank.lastname = lastname
        Bank.ContactFullName = lastname
        Bank.middlename = _contactFull.bank_korrschet
        Bank.firstname = _contactFull.bank_bik


        ' A bank with no name or no bank_bik forces editAfterCreate to True. With showEditor True,
        ' the user must then confirm ContactEditForm or the bank is deleted again.
        If String.IsNullOrEmpty(Bank.lastname) OrElse
           String.IsNullOrEmpty(Bank.firstname) Then
          editAfterCreate = True
        End If
        ds.Contact.AddContactRow(Bank)
        ' As in ContactList2, the bank must exist in the database before ContactEditForm is opened
        ' on its contact_id.
        OBVEVO.Data.BO.ContactBO.Create(ds)
        ContactController.AddLogsForDataSet(ds, "Создана запись ", CType(OBVEVO.UIBase.AMABaseController.Instance, MainController).AMAState.ManProcId)
        ' setAddress mirrors editAfterCreate, including the value forced above.
        If editAfterCreate Then
          setAddress = editAfterCreate
        End If
        If showEditor = True AndAlso
           setAddress = True Then
          If (New ContactEditForm(
            True, Bank.contact_id, ManProcId, False, False)).ShowDialog = Windows.Forms.DialogResult.OK Then
            Return Bank
          Else
            OBVEVO.Data.BO.ContactBO.Delete(Bank.contact_id)
            ContactController.AddLogsForDataSet(ds, "Удалена запись ", ManProcId)
            Return Nothing
          End If
        Else
          Return Bank
        End If
      Else
        Return Nothing
      End If
    End Function

  End Class
  ''' <summary>
  ''' Lists all commitment types regardless of context; forConfig is kept only to pass to
  ''' NewKindForm together with the kind code "C".
  ''' </summary>
  Public Class CommitmentTypeList
    Inherits LookupFilterBase
    Private _forConfig As Boolean
    Public Sub New(Optional ByVal forConfig As Boolean = False)
      MyBase.New()
      Me.Title = "Виды обязательств"
      Me.IsCreateNewObject = True
      Me._forConfig = forConfig
      Me.Columns = {New OBVEVO.Common.CS.UI.Grids.ColumnInfo("commitment_name", "Обязательство", 100, True, True, ,
                                                              Xceed.Grid.SortDirection.Ascending)}
    End Sub

    Public Overrides Function LoadData() As System.Data.DataTable
      Me.LoadContextIds()
      ' LoadContextIds is still called, though GetAll takes no context id.
      Return OBVEVO.Data.BO.CommitmentBO.GetAll().Commitment
    End Function

    Public Overrides Function CreateDialogNewObject() As System.Windows.Forms.Form
      Return New NewKindForm("C", Me._forConfig)
    End Function

  End Class
  ''' <summary>
  ''' Lists the contacts that GetContactByAccountContactID returns for DeptorID, shown by lastname
  ''' with a zero-width contact_id column; new entries go through DeptorAccountForm.
  ''' </summary>
  Public Class BankList
    Inherits LookupFilterBase
    Public Sub New()
      MyBase.New()
      Me.IsCreateNewObject = True
      Me.Title = "Банки"
      Me.Columns = {
        New OBVEVO.Common.CS.UI.Grids.ColumnInfo("lastname", "Банк", 350, True, True, ,
          Xceed.Grid.SortDirection.Ascending), _
        New OBVEVO.Common.CS.UI.Grids.ColumnInfo("contact_id", "", 0, True, False, ,
          Xceed.Grid.SortDirection.Ascending)}
    End Sub
    Public Overrides Function LoadData() As System.Data.DataTable
      Me.LoadContextIds()
      Return OBVEVO.Data.BO.ContactBO.GetContactByAccountContactID(Me.DeptorID).Contact
    End Function

    Public Overrides Function CreateDialogNewObject() As System.Windows.Forms.Form
      Return New DeptorAccountForm(
        Me.DeptorID,
        OBVEVO.Data.BO.DeptorAccountBO.GetByDeptorId(DeptorID),
        Nothing,
        True, True, Guid.Empty)
    End Function

  End Class
End Namespace
