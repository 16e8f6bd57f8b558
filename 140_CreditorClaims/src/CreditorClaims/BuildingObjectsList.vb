' Defines picker lists built on ContactFilterBase. In each one, the constructor sets a title,
' allows new objects and declares the grid columns. LoadData returns the table the grid shows, and
' CreateDialogNewObject returns the form used to add an entry. Lists that depend on the current
' case or debtor call LoadContext before they read ManProcId or DeptorID. The two lists that
' search analytics also override CreateDialogNewObjectOfAnalytics, which turns a resolved
' ContactLite into a saved and logged contact row and may open an edit dialog; cancelling that
' dialog deletes the row again and returns Nothing.
Imports GARTARO.Data.CS.Debtor.Forms
Imports GARTARO.Data.CS.Debtor.Model
Imports OBVEVO.Analytics.Serialization
Imports OBVEVO.Common.CS.UI.Grids
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.UIBase
Imports Xceed.Grid

Namespace CreditorClaims

    ''' <summary>
    ''' Lists the buildings of a case, sorted by name. Only the name column passes a caption; the
    ''' four address columns pass String.Empty in that position.
    ''' </summary>
    Public Class BuildingObjectsList

        Inherits ContactFilterBase

        Public Sub New()
            IsCreateNewObject = True
            Me.Title = "Объекты строительства"

            Me.Columns = New ColumnInfo() _
                    {New ColumnInfo("name", "Наименование", 100, True, True, , SortDirection.Ascending), _
                     New ColumnInfo("post_index", String.Empty, 100, True), _
                     New ColumnInfo("province", String.Empty, 100, True), _
                     New ColumnInfo("city", String.Empty, 100, True), _
                     New ColumnInfo("address", String.Empty, 100, True)}
        End Sub

        Public Overrides Function LoadData() As DataTable
            ' LoadContext runs before ManProcId is read, so the buildings are fetched for the case
            ' id of the freshly loaded context.
            LoadContext()
            Return BuildingBO.GetByManProc(ManProcId).Building
        End Function

        Public Overrides Function CreateDialogNewObject() As System.Windows.Forms.Form
            Return New BuildingPropertiesForm(ManProcId, Nothing)
        End Function

    End Class

    ''' <summary>
    ''' One class serves every category kind. The type string given to the constructor both filters
    ''' LoadData and is handed to the new-item prompt, so listing and creating use the same category
    ''' type.
    ''' </summary>
    Public Class CategoryList
        Inherits ContactFilterBase
        Private _accountCategoryType As String

        Public Sub New(ByVal title As String, ByVal categoryType As String)
            IsCreateNewObject = True
            Me._accountCategoryType = categoryType
            Me.Title = title
            Me.Columns = New ColumnInfo() { _
                    New ColumnInfo("category_name", "Наименование", 100, True, True, , SortDirection.Ascending)}
        End Sub


        Public Overrides Function LoadData() As DataTable
            ' There is no LoadContext call here, because the query depends only on the category
            ' type and not on the current case or debtor.
            Return AccountCategoryBO.GetByType(_accountCategoryType).AccountCategory
        End Function

        Public Overrides Function CreateDialogNewObject() As System.Windows.Forms.Form
            ' The False argument sits in the same position that CommitmentTypesList fills from its
            ' onlyForManProc flag.
            Return New NewItemPromptForm(_accountCategoryType, False)
        End Function
    End Class

    Public Class BankAccountsList
        Inherits ContactFilterBase

        Public Sub New()
            IsCreateNewObject = True
            Me.Title = "Банковские счета"
            ' Only is_active is declared with GridColumnTypes.Boolean; the bank and account
            ' columns use the default type.
            Me.Columns = New ColumnInfo() { _
                    New ColumnInfo("bank_fullname", "Банк", 350, True, True, , SortDirection.Ascending), _
                    New ColumnInfo("account", "Расчетный счет", 230, True, True), _
                    New ColumnInfo("is_active", "Основной", 50, True, True, GridColumnTypes.Boolean)}
        End Sub

        Public Overrides Function LoadData() As DataTable
            LoadContext()
            ' DeptorID is read after LoadContext, so the accounts are those of the debtor in the
            ' context loaded for this call.
            Return DeptorAccountBO.GetByDeptorId(DeptorID).DeptorAccount
        End Function

        Public Overrides Function CreateDialogNewObject() As System.Windows.Forms.Form
            Dim deptorAccountBridge As New DebtorAccountBridge()
            ' The ids come straight from the main controller's AMAState, not from DeptorID or
            ' ManProcId, so this method does not depend on an earlier LoadContext call.
            Dim debtorId As Guid = CType(AMABaseController.Instance, MainController).AMAState.DebtorID
            Dim procId As Guid = CType(AMABaseController.Instance, MainController).AMAState.ManProcId
            ' The debtor's existing accounts are queried again here rather than taken from the
            ' grid, so the form receives the full current set.
            Dim deptorAccounts As DeptorAccountDS = DeptorAccountBO.GetByDeptorId(debtorId)
            Return New FormDebtorAccount(LicenseManager2.CurrentLicense.license_id, WorkspaceState.MaxSupportDate, CType(deptorAccountBridge, IDebtorAccountBridge), deptorAccounts, procId, debtorId, WorkspaceState.CurrentUser.Id, True, False, False)

        End Function
    End Class

    ''' <summary>
    ''' General contact list with analytics search on and no category filter. It has no LoadData
    ''' override, so the rows come from the base class.
    ''' </summary>
    Public Class PrimaryDataList
        Inherits ContactFilterBase

        Public Sub New()
            Me.Title = "Заполнение первичных данных"
            Me.IsCreateNewObject = True
            Me.Analytics.SearchInAnalytics = True
            ' The columns form two address blocks, post_index/region1/city/a_address and their …2
            ' counterparts. These are the eight fields that ExtractAddresses is given in the
            ' analytics path below.
            Me.Columns = New ColumnInfo() _
                    {New ColumnInfo("ContactFullName", "Наименование", 100, True, True, , SortDirection.Ascending), _
                 New ColumnInfo("post_index", String.Empty, 100, True), _
                 New ColumnInfo("region1", String.Empty, 100, True), _
                 New ColumnInfo("city", String.Empty, 100, True), _
                 New ColumnInfo("a_address", String.Empty, 100, True), _
                 New ColumnInfo("inn", String.Empty, 100, True), _
                 New ColumnInfo("ogrn", String.Empty, 100, True), _
                 New ColumnInfo("post_index2", String.Empty, 100, True), _
                 New ColumnInfo("region2", String.Empty, 100, True), _
                 New ColumnInfo("city2", String.Empty, 100, True), _
                 New ColumnInfo("a_address2", String.Empty, 100, True),
                 New ColumnInfo("lastname", String.Empty, 100, True),
                 New ColumnInfo("firstname", String.Empty, 100, True),
                 New ColumnInfo("middlename", String.Empty, 100, True)}
        End Sub

        Public Overrides Function CreateDialogNewObject() As System.Windows.Forms.Form
            Return New ContactEditForm()
        End Function

        ''' <summary>
        ''' Turns an analytics hit into a stored company contact. The result is Nothing when
        ''' ResolveContact yields nothing or the user cancels the dialog; otherwise it is the new
        ''' row, already saved.
        ''' </summary>
        Public Overrides Function CreateDialogNewObjectOfAnalytics(ByVal analyticCreditor As ContactLite,
                                                                   ByVal showForms As Boolean,
                                                                   Optional ByVal forcedShowForms As Boolean = True) As System.Data.DataRow
            ' If ResolveContact returns Nothing, nothing is created and the function falls through
            ' to the final Return Nothing.
            Dim nomanTest = ResolveContact(analyticCreditor)
            If Not IsNothing(nomanTest) Then
                Dim creditorDs As New ContactDS()
                Dim draft_test = ContactBO.NewContactRow(creditorDs)
                draft_test.email = nomanTest.email
                draft_test.fax = nomanTest.fax
                draft_test.fulladdress = nomanTest.address
                draft_test.inn = nomanTest.inn
                draft_test.director = nomanTest.fio
                ' A non-empty KPP shorter than 7 characters is stored as empty. A null or empty
                ' KPP, or one of 7 or more characters, is copied unchanged. Example: "12345" (5
                ' characters) becomes String.Empty, while "1234567" is kept.
                If Not String.IsNullOrEmpty(nomanTest.kpp) AndAlso nomanTest.kpp.Length < 7 Then
                    draft_test.kpp = String.Empty
                Else
                    draft_test.kpp = nomanTest.kpp
                End If
                draft_test.ogrn = nomanTest.ogrn
                draft_test.phone = nomanTest.phone

                ' The full title is cut to its first 255 characters for lastname. For example, a
                ' 300-character title keeps characters 0 to 254, while a null, empty or shorter
                ' title is copied as is.
                If Not String.IsNullOrEmpty(nomanTest.title) AndAlso nomanTest.title.Length > 255 Then
                    draft_test.lastname = nomanTest.title.Substring(0, 255)
                Else
                    draft_test.lastname = nomanTest.title
                End If

                ' The short title gets the same 255-character cut as lastname.
                If Not String.IsNullOrEmpty(nomanTest.stitle) AndAlso nomanTest.stitle.Length > 255 Then
                    draft_test.shortname = nomanTest.stitle.Substring(0, 255)
                Else
                    draft_test.shortname = nomanTest.stitle
                End If

                ' ContactFullName receives the whole title, without the 255-character cut that was
                ' applied to lastname.
                draft_test.ContactFullName = nomanTest.title
                ' The eight row fields passed here cover both address blocks shown in the grid and
                ' take their values from the resolved contact.
                ExtractAddresses(nomanTest, draft_test.post_index, draft_test.region1, draft_test.city, draft_test.a_address,
                                  draft_test.post_index2, draft_test.region2, draft_test.city2, draft_test.a_address2)
                ' Every contact created through this path is typed as Company, unlike the Bank
                ' type used by CreditOrganizationsList.
                draft_test.type_id = DBCommon.GetGuid(DBCommon.ContactType.Company)
                creditorDs.Contact.AddContactRow(draft_test)
                ' The row is saved before any dialog opens, so ContactEditForm can open it by
                ' contact_id. A cancelled dialog therefore needs the explicit Delete below.
                ContactBO.Create(creditorDs, Nothing)

                ContactController.AddLogsForDataSet(creditorDs, "Создана запись ",
                                                CType(AMABaseController.Instance, MainController).AMAState.ManProcId, Nothing)

                ' The dialog opens only when both flags are True. If either one is False, the
                ' saved row is returned without review.
                If forcedShowForms AndAlso showForms Then
                    Using forms_test As New ContactEditForm(True, draft_test.contact_id, ManProcId, False, False)
                    If forms_test.ShowDialog() <> DialogResult.OK Then
                        ' On cancel, the stored contact is removed and a deletion log is written
                        ' for the same dataset, so the caller gets Nothing.
                        ContactBO.Delete(draft_test.contact_id)
                        ContactController.AddLogsForDataSet(creditorDs, "Удалена запись ", ManProcId, Nothing)
                        Return Nothing
                    End If
                    End Using
                End If
                ' The returned row belongs to creditorDs and carries the same contact_id the
                ' dialog was opened with.
                Return draft_test
            End If
            Return Nothing
        End Function

    End Class

    ''' <summary>
    ''' Bank picker: analytics search is limited to the bank category, LoadData lists banks for the
    ''' current debtor, and new entries are created as Bank contacts.
    ''' </summary>
    Public Class CreditOrganizationsList
        Inherits ContactFilterBase

        Public Sub New()
            Title = "Кредитные организации"
            Me.IsCreateNewObject = True
            Me.Analytics.CategorySearch = DBCommon.AnalyticsSearchCategories.Банки.ToString()
            Me.Analytics.SearchInAnalytics = True
            Me.Columns = New ColumnInfo() _
                    {New ColumnInfo("ContactFullName", "Наименование", 100, True, True, , SortDirection.Ascending), _
                 New ColumnInfo("post_index", String.Empty, 100, True), _
                 New ColumnInfo("region1", String.Empty, 100, True), _
                 New ColumnInfo("city", String.Empty, 100, True), _
                 New ColumnInfo("a_address", String.Empty, 100, True), _
                 New ColumnInfo("inn", String.Empty, 100, True), _
                 New ColumnInfo("ogrn", String.Empty, 100, True), _
                 New ColumnInfo("post_index2", String.Empty, 100, True), _
                 New ColumnInfo("region2", String.Empty, 100, True), _
                 New ColumnInfo("city2", String.Empty, 100, True), _
                 New ColumnInfo("a_address2", String.Empty, 100, True),
                 New ColumnInfo("lastname", String.Empty, 100, True),
                 New ColumnInfo("firstname", String.Empty, 100, True),
                 New ColumnInfo("middlename", String.Empty, 100, True)}
        End Sub

        Public Overrides Function LoadData() As System.Data.DataTable
            LoadContext()
            ' GetBankWithoutAccount is keyed by DeptorID, which is read only after LoadContext has
            ' run.
            Return ContactBO.GetBankWithoutAccount(DeptorID).Contact
        End Function

        Public Overrides Function CreateDialogNewObject() As System.Windows.Forms.Form
            Return New ContactEditForm(DBCommon.ContactType.Bank)
        End Function

        ''' <summary>
        ''' Builds a Bank contact from an analytics hit. Unlike the PrimaryDataList version, it
        ''' applies no 255-character cut to names. It also decides whether to show the dialog from
        ''' the completeness of the data as well as from the flags.
        ''' </summary>
        Public Overrides Function CreateDialogNewObjectOfAnalytics(ByVal analyticCreditor As ContactLite,
                                                                   ByVal showForms As Boolean,
                                                                   Optional ByVal forcedShowForms As Boolean = True) As System.Data.DataRow
            Dim nomanTest = ResolveContact(analyticCreditor)
            If Not IsNothing(nomanTest) Then
                Dim nameIsEmpty = False
                Dim creditorDs As New ContactDS()
                Dim creditor = ContactBO.NewContactRow(creditorDs)
                creditor.email = nomanTest.email
                creditor.fax = nomanTest.fax
                creditor.fulladdress = nomanTest.address
                creditor.inn = nomanTest.inn
                creditor.director = nomanTest.fio

                ' Same KPP rule as in the company path: a non-empty value shorter than 7
                ' characters becomes empty, and anything else is copied.
                If Not String.IsNullOrEmpty(nomanTest.kpp) AndAlso nomanTest.kpp.Length < 7 Then
                    creditor.kpp = String.Empty
                Else
                    creditor.kpp = nomanTest.kpp
                End If

                creditor.ogrn = nomanTest.ogrn
                creditor.phone = nomanTest.phone
                Dim contactName As String
                ExtractAddresses(nomanTest, creditor.post_index, creditor.region1, creditor.city, creditor.a_address,
                                  creditor.post_index2, creditor.region2, creditor.city2, creditor.a_address2)
                creditor.type_id = DBCommon.GetGuid(DBCommon.ContactType.Bank)
                ' The short title wins when present. For example, stitle "X" with title "Y Z"
                ' gives "X". A null or empty stitle falls back to title, which may itself be empty
                ' and then triggers the check below.
                If String.IsNullOrEmpty(nomanTest.stitle) Then
                    contactName = nomanTest.title
                Else
                    contactName = nomanTest.stitle
                End If
                creditor.lastname = contactName
                creditor.ContactFullName = contactName
                'П/с
                creditor.middlename = nomanTest.bank_korrschet
                'БИК
                creditor.firstname = nomanTest.bank_bik
                'Если название банка или его бик не указаны, значит аналитика не без дефектов и нужно вывести предупреждение 
                If String.IsNullOrEmpty(creditor.lastname) OrElse
                   String.IsNullOrEmpty(creditor.firstname) Then
                    ' This overrides the caller's value, so with forcedShowForms set such a bank always
                    ' goes through the dialog.
                    showForms = True
                End If
                ' As with companies, the row is saved and logged before the dialog decision, so a
                ' cancelled dialog has to delete it again.
                creditorDs.Contact.AddContactRow(creditor)
                ContactBO.Create(creditorDs, Nothing)

                ContactController.AddLogsForDataSet(creditorDs, "Создана запись ",
                                                CType(AMABaseController.Instance, MainController).AMAState.ManProcId, Nothing)


                ' From here on, nameIsEmpty equals showForms. It is true if the caller asked
                ' for the check or if the name or BIK is missing.
                If showForms Then
                    nameIsEmpty = showForms
                End If

                ' With forcedShowForms False no dialog is shown, even for a bank without a name or BIK,
                ' and the stored row is returned.
                If forcedShowForms Then

                    If nameIsEmpty Then
                        Using forms_test As New ContactEditForm(True, creditor.contact_id, ManProcId, False, False)
                        If forms_test.ShowDialog() <> DialogResult.OK Then
                            ' On cancel, the stored bank is deleted and the removal is logged, so
                            ' Nothing reaches the caller instead of a half-checked record.
                            ContactBO.Delete(creditor.contact_id)
                            ContactController.AddLogsForDataSet(creditorDs, "Удалена запись ", ManProcId, Nothing)
                            Return Nothing
                        End If
                        End Using
                    End If
                End If
                Return creditor
            End If
            Return Nothing
        End Function

    End Class

    ''' <summary>
    ''' The onlyForManProc flag does not change LoadData. It is only forwarded to the new-item
    ''' prompt, together with the fixed type string "C" in the position where CategoryList passes
    ''' its category type.
    ''' </summary>
    Public Class CommitmentTypesList
        Inherits ContactFilterBase
        Private _onlyForManProc As Boolean

        Public Sub New(Optional ByVal onlyForManProc As Boolean = False)
            Me.Title = "Виды обязательств"
            Me.IsCreateNewObject = True
            _onlyForManProc = onlyForManProc
            Me.Columns = New ColumnInfo() _
                    {New ColumnInfo("commitment_name", "Обязательство", 100, True, True, , SortDirection.Ascending)}
        End Sub

        Public Overrides Function LoadData() As DataTable
            LoadContext()
            ' The query takes no id, so the list is the same whatever context LoadContext has
            ' loaded.
            Return CommitmentBO.GetAll().Commitment
        End Function

        Public Overrides Function CreateDialogNewObject() As System.Windows.Forms.Form
            Return New NewItemPromptForm("C", _onlyForManProc)
        End Function
    End Class

    ''' <summary>
    ''' Lists the banks linked to the debtor's accounts. contact_id is declared with width 0, so the
    ''' id is present in each grid row but takes no visible space.
    ''' </summary>
    Public Class BanksList
        Inherits ContactFilterBase

        Public Sub New()
            IsCreateNewObject = True
            Me.Title = "Банки"
            Me.Columns = New ColumnInfo() _
                    {New ColumnInfo("lastname", "Банк", 350, True, True, , SortDirection.Ascending), _
                     New ColumnInfo("contact_id", "", 0, True, False, , SortDirection.Ascending)}
        End Sub

        Public Overrides Function LoadData() As DataTable
            LoadContext()
            Return ContactBO.GetContactByAccountContactID(DeptorID).Contact
        End Function

        Public Overrides Function CreateDialogNewObject() As System.Windows.Forms.Form
            ' DeptorID is read here without calling LoadContext first, so the value comes from
            ' whatever context was loaded most recently, and the form receives the debtor's
            ' current accounts.
            Return New DeptorAccountForm(DeptorID, DeptorAccountBO.GetByDeptorId(DeptorID), Nothing, True, True, Guid.Empty, Nothing)
        End Function
    End Class
End Namespace
