' Defines grid sources over a shared filter base: a debtor list, a general contact list, a
' receivables list and a contact list limited to one type. Each grid sets its title, columns and
' analytics search options in its constructor, and returns its table from LoadData. Debtor and
' contact grids can add records two ways: through an edit dialog, or by copying a contact picked
' in analytics into a new row. That copy path resolves the full contact, saves the row at once,
' and may then open an edit dialog; if the user cancels it, the saved record is deleted again.
Imports OBVEVO.Common.CS.UI.Grids
Imports OBVEVO.Analytics.Serialization
Imports OBVEVO.Common.CS.Extensions
Imports OBVEVO.UIBase
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Common
Imports OBVEVO.Data.DBCommon
Imports OBVEVO.WebView2Adapter

Namespace CreditorClaims

    ''' <summary>
    ''' Lists debtors for one manager, split by category, and creates, checks and deletes them. Its
    ''' constructor gives the two Guid fields swapped meanings, so each use below must read them as
    ''' the existing constructor comment states.
    ''' </summary>
    Public Class DebtorCompanies : Inherits ContactFilterBase

        Private Field_parent_id As Guid
        Private Field_deptor_id As Guid
        ''' <summary>
        ''' Category string from the constructor; LoadData compares it with the same literal the
        ''' constructor tests.
        ''' </summary>
        Private field_category As String

        ''' <summary>
        ''' parent_id is stored in Field_deptor_id and debtorManagerId in Field_parent_id. LoadData and
        ''' the created forms use them under those field names.
        ''' </summary>
        Public Sub New(ByVal parent_id As Guid, ByVal debtorManagerId As Guid, category As String)
            ' A category equal to this literal gets the citizen title and turns analytics search
            ' off; any other value, including Nothing, gets the companies title with search on.
            If category = "Физическое лицо" Then
                MyBase.Title = "Гражданин"
                MyBase.Analytics.SearchInAnalytics = False
            Else
                MyBase.Title = "Предприятия"
                MyBase.Analytics.SearchInAnalytics = True
            End If
            ' Only the name column is visible with a caption, and it is the initial sort,
            ' ascending at position 0; the other columns have empty captions.
            MyBase.Columns = {New ColumnInfo("name", "Наименование", 100, True, True, GridColumnTypes.String, Xceed.Grid.SortDirection.Ascending, 0),
    New ColumnInfo("inn", String.Empty, 100, True, False, GridColumnTypes.String),
    New ColumnInfo("ogrn", String.Empty, 100, True, False, GridColumnTypes.String),
    New ColumnInfo("a_address", String.Empty, 100, True, False, GridColumnTypes.String),
    New ColumnInfo("city", String.Empty, 100, True, False, GridColumnTypes.String),
    New ColumnInfo("region1", String.Empty, 100, True, False, GridColumnTypes.String),
    New ColumnInfo("post_index", String.Empty, 100, True, False, GridColumnTypes.String),
    New ColumnInfo("a_address2", String.Empty, 100, True, False, GridColumnTypes.String),
    New ColumnInfo("city2", String.Empty, 100, True, False, GridColumnTypes.String),
    New ColumnInfo("post_index2", String.Empty, 100, True, False, GridColumnTypes.String),
    New ColumnInfo("region2", String.Empty, 100, True, False, GridColumnTypes.String)}
            Field_parent_id = debtorManagerId
            Field_deptor_id = parent_id
            MyBase.IsCreateNewObject = True
            field_category = category
        End Sub

        Public Overrides Function LoadData() As DataTable
            ' For the literal category, rows are fetched for that category. Otherwise the literal
            ' is passed as the category to exclude, so the list holds every other category,
            ' whatever value was passed in.
            If field_category = "Физическое лицо" Then
                Return DeptorBO.GetListButProcedureByCategory(Field_parent_id, Field_deptor_id, field_category).Deptor
            Else
                Return DeptorBO.GetListButProcedureByNotIncludingСategory(Field_parent_id, Field_deptor_id, "Физическое лицо").Deptor
            End If
        End Function

        ''' <summary>
        ''' With a host and a positive MaxDebtors, the manager's current debtors are counted against
        ''' that limit. A missing host, or MaxDebtors of 0 or less, means no limit is checked.
        ''' </summary>
        Public Overrides Function CreateDialogNewObject() As Form
            If Launcher.Host IsNot Nothing AndAlso Launcher.Host.MaxDebtors > 0 Then
                Dim dsDeptor2 As DeptorDS = DeptorBO.GetByManagerId(WorkspaceState.CurrentManagerId, True)
                ' Strict comparison: with MaxDebtors 5 and 4 existing debtors a new one is
                ' allowed; with 5 the warning below is shown and no form is returned.
                If dsDeptor2.Deptor.Count < Launcher.Host.MaxDebtors Then
                    Dim df As AddDeptorForm = New AddDeptorForm(WorkspaceState.CurrentManagerId, dsDeptor2.Deptor.Count)
                    ' Anything but OK from the add dialog cancels creation. On OK, the debtor form
                    ' opens for the id the add dialog produced.
                    If Not df.ShowDialog() = Windows.Forms.DialogResult.OK Then Return Nothing
                    Return New DebtorForm(WorkspaceState.CurrentManagerId, df._createdDeptorId, Field_deptor_id)
                Else
                    Alert.Warning(Nothing, "ВНИМАНИЕ! В текущей регистрации программы исчерпано максимальное число предприятий." + vbNewLine + "Создание нового предприятия ЗАПРЕЩЕНО! Обратитесь в сервисный центр.")
                    Return Nothing
                End If

            Else
                ' With no limit in force, the add step is skipped and the debtor form opens with
                ' empty manager and debtor ids.
                Return New DebtorForm(Guid.Empty, Guid.Empty, Field_deptor_id)
            End If
        End Function

        ''' <summary>
        ''' Same limit rule as CreateDialogNewObject, but the new row is built from an analytics
        ''' contact rather than a dialog.
        ''' </summary>
        Public Overrides Function CreateDialogNewObjectOfAnalytics(ContactFromAnalytics As ContactLite, EfrsbSetting As Boolean, Optional trollerRecordCreation As Boolean = True) As DataRow
            ' Loaded before the limit check because it serves twice: its count is tested against
            ' MaxDebtors, and CreatingRecordWithAnalytics adds the new row to this same dataset.
            Dim dsDeptor As DeptorDS = DeptorBO.GetByManagerId(WorkspaceState.CurrentManagerId, True)

            If Launcher.Host IsNot Nothing AndAlso Launcher.Host.MaxDebtors > 0 Then

                If dsDeptor.Deptor.Count < Launcher.Host.MaxDebtors Then

                    Return CreatingRecordWithAnalytics(ContactFromAnalytics, dsDeptor, EfrsbSetting, trollerRecordCreation)
                Else
                    Alert.Warning(Nothing, "ВНИМАНИЕ! В текущей регистрации программы исчерпано максимальное число предприятий." + vbNewLine + "Создание нового предприятия ЗАПРЕЩЕНО! Обратитесь в сервисный центр.")
                    Return Nothing
                End If
            End If
            ' Reached when no limit applies, meaning no host or MaxDebtors of 0 or less.
            Return CreatingRecordWithAnalytics(ContactFromAnalytics, dsDeptor, EfrsbSetting, trollerRecordCreation)
        End Function

        ''' <summary>
        ''' Builds a debtor row from the resolved contact, saves it, then may open the debtor form
        ''' for review. Returns the saved row, or Nothing if the contact could not be resolved or
        ''' the user cancelled the form.
        ''' </summary>
        Private Function CreatingRecordWithAnalytics(ContactFromAnalytics As ContactLite, dsDeptor As DeptorDS, EfrsbSetting As Boolean, trollerRecordCreation As Boolean) As DataRow

            Dim digest As ContactFull = ResolveContact(ContactFromAnalytics)
            ' Set when required data is missing; together with EfrsbSetting it decides whether the
            ' debtor form opens after saving.
            Dim eForm As Boolean
            ' Stays Nothing when the contact cannot be resolved, and that Nothing is what the
            ' method returns.
            Dim DeptorRow As DeptorDS.DeptorRow

            If Not IsNothing(digest) Then
                DeptorRow = dsDeptor.Deptor.NewDeptorRow()
                DeptorRow.manager_id = Field_parent_id
                DeptorRow.deptor_id = Guid.NewGuid()
                DeptorRow.inn = digest.inn
                DeptorRow.name = digest.stitle
                DeptorRow.fullname = digest.title
                DeptorRow.ogrn = digest.ogrn
                ' Missing INN, short name or full name marks the row for review.
                eForm = (String.IsNullOrEmpty(DeptorRow.inn) Or String.IsNullOrEmpty(DeptorRow.name) Or String.IsNullOrEmpty(DeptorRow.fullname))
                ' With no director name, the three name parts are set to empty strings and the row
                ' is marked for review.
                If (digest.fio Is Nothing Or String.IsNullOrEmpty(digest.fio)) Then
                    DeptorRow.manager_type = 1
                    DeptorRow.manager_firstname = String.Empty
                    DeptorRow.manager_middlename = String.Empty
                    DeptorRow.manager_lastname = String.Empty
                    eForm = True
                Else
                    ' Split on single spaces, so repeated spaces produce empty parts, and those
                    ' parts still count toward the three.
                    Dim psppo As String() = digest.fio.Split(" ".ToCharArray())

                    ' Exactly three parts are read as last, first and middle name: "A B C" gives
                    ' lastname A, firstname B, middlename C. "A  B" also yields three parts, with
                    ' an empty middle one, so the row is marked for review only if the first or
                    ' last name part is empty.
                    If psppo.Count = 3 Then
                        DeptorRow.manager_type = 1
                        DeptorRow.manager_firstname = psppo(1)
                        DeptorRow.manager_middlename = psppo(2)
                        DeptorRow.manager_lastname = psppo(0)
                        eForm = eForm OrElse String.IsNullOrEmpty(psppo(1)) OrElse String.IsNullOrEmpty(psppo(0))
                    Else
                        ' Any other part count, for example two words, stores the whole string as
                        ' the last name with manager_type 2, and leaves the review flag as it was.
                        DeptorRow.manager_type = 2
                        DeptorRow.manager_lastname = digest.fio
                    End If
                End If

                ' A non-empty KPP shorter than 7 characters is blanked, so "12345" becomes empty;
                ' one of 7 or more characters is copied as is, and so is an empty value or
                ' Nothing.
                If Not String.IsNullOrEmpty(digest.kpp) AndAlso digest.kpp.Length < 7 Then
                    DeptorRow.kpp = String.Empty
                Else
                    DeptorRow.kpp = digest.kpp
                End If
                DeptorRow.okpo = digest.okpo
                If Not IsNothing(digest.okved) Then
                    ' OKVED codes are joined in order with no separator.
                    For Each Item As String In digest.okved
                        DeptorRow.okved += Item
                    Next
                End If
                ' Receives the row's two address sets: index, region, city and address for the
                ' first set, then the same for the second.
                ExtractAddresses(digest,
                                      DeptorRow.post_index, DeptorRow.region1, DeptorRow.city, DeptorRow.a_address,
                                      DeptorRow.post_index2, DeptorRow.region2, DeptorRow.city2, DeptorRow.a_address2)

                DeptorRow.phone = digest.phone
                DeptorRow.fax = digest.fax
                ' Overwrites the manager_id set when the row was created, so the saved value is
                ' the current workspace manager, not Field_parent_id.
                DeptorRow.manager_id = WorkspaceState.CurrentManagerId
                dsDeptor.Deptor.AddDeptorRow(DeptorRow)
                ' Saved before any dialog opens, so the form below edits a record that already
                ' exists in storage.
                DeptorBO.Create(dsDeptor, Nothing)
                ' A true EfrsbSetting forces the review form even when no data is missing; a false
                ' one leaves the flag computed above.
                If EfrsbSetting Then
                    eForm = EfrsbSetting
                End If
                ' With trollerRecordCreation False, no dialog opens and the saved row is returned
                ' even if data is missing.
                If trollerRecordCreation AndAlso eForm Then
                    Dim cf As New DebtorForm(WorkspaceState.CurrentManagerId, DeptorRow.deptor_id, Field_deptor_id)
                    If cf.ShowDialog <> Windows.Forms.DialogResult.OK Then

                        'удаляем контрагента если нажали кнопку Отменить 21.07.2021
                        BO.DeptorBO.Delete(DeptorRow.deptor_id)
                        Return Nothing
                    End If
                End If
            End If
            Return DeptorRow
        End Function

        ''' <summary>
        ''' Deletes a debtor only when ManagerProcedureBO returns no procedures for it; otherwise
        ''' the user is told to remove those procedures first and nothing is deleted.
        ''' </summary>
        Public Overrides Sub DeleteObject(ByVal WindowOwner As Form, ByVal Obj As Object)
            Dim dr As DeptorDS.DeptorRow = CType(Obj, DeptorDS.DeptorRow)
            If ManagerProcedureBO.GetByDeptorId(dr.deptor_id, Nothing).ManagerProcedure.Count <= 0 Then
                DeptorBO.Delete(dr.deptor_id)
            Else
                Alert.Info(WindowOwner, "Необходимо удалить процедуры по предприятию")
            End If
        End Sub
    End Class

    ''' <summary>
    ''' Grid over all contacts. New contacts from analytics get a type chosen by INN length, falling
    ''' back to the type passed to the constructor.
    ''' </summary>
    Public Class ContactsGrid : Inherits ContactFilterBase
        Private Field_contact_type As DBCommon.ContactType

        ''' <summary>
        ''' Private, so every instance goes through the typed constructor, which adds the contact
        ''' type and turns analytics search on.
        ''' </summary>
        Private Sub New()
            MyBase.New()
            MyBase.Title = "Все контрагенты"
            MyBase.IsCreateNewObject = True
            MyBase.Columns = {New ColumnInfo("ContactFullName", "Наименование", 100, True, True, GridColumnTypes.String, Xceed.Grid.SortDirection.Ascending, 0),
            New ColumnInfo("shortname", String.Empty, 100, True, False, GridColumnTypes.String),
            New ColumnInfo("post_index", String.Empty, 100, True, False, GridColumnTypes.String),
            New ColumnInfo("region1", String.Empty, 100, True, False, GridColumnTypes.String),
            New ColumnInfo("city", String.Empty, 100, True, False, GridColumnTypes.String),
            New ColumnInfo("a_address", String.Empty, 100, True, False, GridColumnTypes.String),
            New ColumnInfo("inn", String.Empty, 100, True, False, GridColumnTypes.String),
            New ColumnInfo("ogrn", String.Empty, 100, True, False, GridColumnTypes.String),
            New ColumnInfo("post_index2", String.Empty, 100, True, False, GridColumnTypes.String),
            New ColumnInfo("region2", String.Empty, 100, True, False, GridColumnTypes.String),
            New ColumnInfo("city2", String.Empty, 100, True, False, GridColumnTypes.String),
            New ColumnInfo("a_address2", String.Empty, 100, True, False, GridColumnTypes.String),
            New ColumnInfo("lastname", String.Empty, 100, True, False, GridColumnTypes.String),
            New ColumnInfo("firstname", String.Empty, 100, True, False, GridColumnTypes.String),
            New ColumnInfo("middlename", String.Empty, 100, True, False, GridColumnTypes.String)}
        End Sub

        Public Sub New(ByVal contactType As DBCommon.ContactType)
            Me.New()
            Field_contact_type = contactType
            MyBase.Analytics.SearchInAnalytics = True
        End Sub

        Public Overrides Function LoadData() As DataTable
            ' Loads the base context first, as the other grids do, then returns all contacts with
            ' no filter.
            MyBase.LoadContext()

            Return ContactBO.GetAll("", Nothing).Contact
        End Function

        Public Overrides Function CreateDialogNewObject() As Form
            Return New ContactEditForm()
        End Function

        ''' <summary>
        ''' Copies a resolved analytics contact into a new contact row, saves and logs it, and may
        ''' open the edit form. Returns the row, or Nothing when the contact cannot be resolved or
        ''' the form is cancelled.
        ''' </summary>
        Public Overrides Function CreateDialogNewObjectOfAnalytics(ContactFromAnalytics As ContactLite, EfrsbSetting As Boolean, Optional trollerRecordCreation As Boolean = True) As DataRow
            Dim digest As ContactFull = ResolveContact(ContactFromAnalytics)
            If Not IsNothing(digest) Then
                ' Starts False and becomes True only through EfrsbSetting, so the edit form opens
                ' only when that parameter was passed True or was forced True by the checks below.
                Dim eForm As Boolean = False
                Dim ContactDS As New ContactDS()
                Dim ContactRow As ContactDS.ContactRow = ContactBO.NewContactRow(ContactDS)
                ContactRow.email = digest.email
                ContactRow.fax = digest.fax
                ContactRow.fulladdress = digest.address
                ContactRow.inn = digest.inn
                ContactRow.director = digest.fio
                ' Same KPP rule as the debtor grid: a non-empty value under 7 characters is
                ' blanked.
                If Not String.IsNullOrEmpty(digest.kpp) AndAlso digest.kpp.Length < 7 Then
                    ContactRow.kpp = String.Empty
                Else
                    ContactRow.kpp = digest.kpp
                End If
                ContactRow.ogrn = digest.ogrn
                ContactRow.phone = digest.phone
                ExtractAddresses(digest,
                              ContactRow.post_index, ContactRow.region1, ContactRow.city, ContactRow.a_address,
                              ContactRow.post_index2, ContactRow.region2, ContactRow.city2, ContactRow.a_address2)
                ' A 10-character INN makes the contact a company whatever type the grid was built
                ' with; any other length, or a null INN, uses the grid's type.
                If Not ContactRow.IsinnNull AndAlso ContactRow.inn.Length = 10 Then
                    ContactRow.type_id = DBCommon.GetGuid(DBCommon.ContactType.Company)
                Else
                    ContactRow.type_id = DBCommon.GetGuid(Field_contact_type)
                End If
                ' Last and short names are cut to their first 255 characters, so a 300-character
                ' title keeps 255 here. ContactFullName below still gets the full title.
                If Not String.IsNullOrEmpty(digest.title) AndAlso digest.title.Length > 255 Then
                    ContactRow.lastname = digest.title.Substring(0, 255)
                Else
                    ContactRow.lastname = digest.title
                End If
                If Not String.IsNullOrEmpty(digest.stitle) AndAlso digest.stitle.Length > 255 Then
                    ContactRow.shortname = digest.stitle.Substring(0, 255)
                Else
                    ContactRow.shortname = digest.stitle
                End If
                ContactRow.ContactFullName = digest.title
                ' Person, Bank and Tax rows need both last and first name. Only the Bank branch
                ' assigns firstname here, from the BIK, so for Person and Tax the check sees
                ' whatever firstname value NewContactRow gave the row.
                If ContactRow.type_id = DBCommon.GetGuid(DBCommon.ContactType.Person) OrElse ContactRow.type_id = DBCommon.GetGuid(DBCommon.ContactType.Bank) OrElse ContactRow.type_id = DBCommon.GetGuid(DBCommon.ContactType.Tax) Then
                    If ContactRow.type_id = DBCommon.GetGuid(DBCommon.ContactType.Bank) Then
                        ContactRow.middlename = digest.bank_korrschet
                        ContactRow.firstname = digest.bank_bik
                    End If
                    ' Missing required names force EfrsbSetting True, which then opens the edit
                    ' form whenever trollerRecordCreation allows it.
                    If String.IsNullOrEmpty(ContactRow.lastname) OrElse String.IsNullOrEmpty(ContactRow.firstname) Then EfrsbSetting = True
                Else
                    If String.IsNullOrEmpty(ContactRow.lastname) Then EfrsbSetting = True
                End If
                ContactDS.Contact.AddContactRow(ContactRow)
                ' The contact is created and logged before the edit form opens. Creation is logged
                ' with the controller state's ManProcId, while the form and the delete log use the
                ' base ManProcId.
                ContactBO.Create(ContactDS, Nothing)
                ContactController.AddLogsForDataSet(ContactDS, "Создана запись ", CType(AMABaseController.Instance, MainController).AMAState.ManProcId, Nothing)
                If EfrsbSetting Then
                    eForm = EfrsbSetting
                End If
                If trollerRecordCreation AndAlso eForm Then
                    Dim cf As New ContactEditForm(True, ContactRow.contact_id, ManProcId, False, False)
                    ' Cancelling removes the already-saved contact and logs the removal, then
                    ' returns Nothing.
                    If cf.ShowDialog <> Windows.Forms.DialogResult.OK Then

                        'удаляем контрагента если нажали кнопку Отменить 21.07.2021
                        BO.ContactBO.Delete(ContactRow.contact_id)
                        ContactController.AddLogsForDataSet(ContactDS, "Удалена запись ", ManProcId, Nothing)
                        Return Nothing
                    End If
                End If

                Return ContactRow

            End If
            Return Nothing


        End Function
    End Class

    ''' <summary>
    ''' Read-only list of receivables for the current procedure; it enables no object creation and
    ''' overrides no creation method.
    ''' </summary>
    Public Class DebtorsGrid : Inherits ContactFilterBase

        Public Sub New()

            MyBase.Title = "Дебиторы"

            MyBase.Columns = {New ColumnInfo("DebitorName", "Наименование", 100, True, True, GridColumnTypes.String, Xceed.Grid.SortDirection.Ascending, 0),
                               New ColumnInfo("inn", String.Empty, 100, True, False, GridColumnTypes.String)
                         }
        End Sub

        Public Overrides Function LoadData() As DataTable
            ' LoadContext runs before ManProcId is read in the next line, so the filter is applied
            ' after the context is loaded.
            MyBase.LoadContext()
            ' The empty string is passed as the filter argument along with the procedure id.
            Dim n As DeptorsDebtDS = DeptorDebtsBO.GetFiltered(MyBase.ManProcId, "")
            Return n.DeptorsDebt
        End Function

    End Class


    ''' <summary>
    ''' Contact list limited to one type. The type sets the analytics search category and the type
    ''' given to dialogs and to rows created from analytics.
    ''' </summary>
    Public Class ContactTypeGrid : Inherits ContactFilterBase
        Private Field_contact_type As DBCommon.ContactType

        Public Sub New(ByVal title As String,
                       ByVal [type] As DBCommon.ContactType)
            MyBase.New()
            Field_contact_type = [type]
            MyBase.Title = title
            MyBase.IsCreateNewObject = True
            ' Other and SelfRegulatoryOrganization turn search on without a category. Tax, Bank
            ' and Commissioner also set a search category. Any other type leaves the Analytics
            ' settings as the base class set them.
            Select Case [type]
                Case Is = DBCommon.ContactType.Other
                    MyBase.Analytics.SearchInAnalytics = True
                Case Is = DBCommon.ContactType.Tax
                    MyBase.Analytics.CategorySearch = DBCommon.AnalyticsSearchCategories.Предприятие.ToString
                    MyBase.Analytics.SearchInAnalytics = True
                Case Is = DBCommon.ContactType.Bank
                    MyBase.Analytics.CategorySearch = DBCommon.AnalyticsSearchCategories.Банки.ToString
                    MyBase.Analytics.SearchInAnalytics = True
                Case Is = DBCommon.ContactType.Commissioner
                    MyBase.Analytics.CategorySearch = DBCommon.AnalyticsSearchCategories.ГосударственныйОрган.ToString
                    MyBase.Analytics.SearchInAnalytics = True
                Case Is = DBCommon.ContactType.SelfRegulatoryOrganization
                    MyBase.Analytics.SearchInAnalytics = True
            End Select

            MyBase.Columns = {New ColumnInfo("ContactFullName", "Наименование", 100, True, True, GridColumnTypes.String, Xceed.Grid.SortDirection.Ascending, 0),
            New ColumnInfo("shortname", String.Empty, 100, True, False, GridColumnTypes.String),
            New ColumnInfo("post_index", String.Empty, 100, True, False, GridColumnTypes.String),
            New ColumnInfo("region1", String.Empty, 100, True, False, GridColumnTypes.String),
            New ColumnInfo("city", String.Empty, 100, True, False, GridColumnTypes.String),
            New ColumnInfo("a_address", String.Empty, 100, True, False, GridColumnTypes.String),
            New ColumnInfo("inn", String.Empty, 100, True, False, GridColumnTypes.String),
            New ColumnInfo("ogrn", String.Empty, 100, True, False, GridColumnTypes.String),
            New ColumnInfo("post_index2", String.Empty, 100, True, False, GridColumnTypes.String),
            New ColumnInfo("region2", String.Empty, 100, True, False, GridColumnTypes.String),
            New ColumnInfo("city2", String.Empty, 100, True, False, GridColumnTypes.String),
            New ColumnInfo("a_address2", String.Empty, 100, True, False, GridColumnTypes.String),
            New ColumnInfo("lastname", String.Empty, 100, True, False, GridColumnTypes.String),
            New ColumnInfo("firstname", String.Empty, 100, True, False, GridColumnTypes.String),
            New ColumnInfo("middlename", String.Empty, 100, True, False, GridColumnTypes.String)}
        End Sub

        Public Overrides Function LoadData() As DataTable
            MyBase.LoadContext()

            ' Loads only contacts whose type id matches this grid's type, passing Guid.Empty as
            ' the second argument.
            Return ContactBO.GetByTypeId(DBCommon.GetGuid(Field_contact_type), Guid.Empty).Contact
        End Function

        Public Overrides Function CreateDialogNewObject() As Form
            Return New ContactEditForm(Field_contact_type)
        End Function

        ''' <summary>
        ''' Works like ContactsGrid's analytics creation, with three differences: the type always
        ''' comes from this grid, names are not truncated, and only Person and Bank need a first
        ''' name.
        ''' </summary>
        Public Overrides Function CreateDialogNewObjectOfAnalytics(ContactFromAnalytics As ContactLite, EfrsbSetting As Boolean, Optional trollerRecordCreation As Boolean = True) As DataRow
            Dim digest As ContactFull = ResolveContact(ContactFromAnalytics)
            If Not IsNothing(digest) Then
                Dim eForm As Boolean = False
                Dim ContactDS As New ContactDS()
                Dim ContactRow As ContactDS.ContactRow = ContactBO.NewContactRow(ContactDS)
                ContactRow.email = digest.email
                ContactRow.fax = digest.fax
                ContactRow.fulladdress = digest.address
                ContactRow.inn = digest.inn
                ContactRow.director = digest.fio
                If Not String.IsNullOrEmpty(digest.kpp) AndAlso digest.kpp.Length < 7 Then
                    ContactRow.kpp = String.Empty
                Else
                    ContactRow.kpp = digest.kpp
                End If
                ContactRow.ogrn = digest.ogrn
                ContactRow.phone = digest.phone
                ExtractAddresses(digest,
                              ContactRow.post_index, ContactRow.region1, ContactRow.city, ContactRow.a_address,
                              ContactRow.post_index2, ContactRow.region2, ContactRow.city2, ContactRow.a_address2)
                ContactRow.type_id = DBCommon.GetGuid(Field_contact_type)
                Dim lastname As String
                ' Prefers the short title and falls back to the full title when the short one is
                ' empty. The chosen value is used for both the last name and the display name,
                ' with no 255-character cut.
                If String.IsNullOrEmpty(digest.stitle) Then
                    lastname = digest.title
                Else
                    lastname = digest.stitle
                End If
                ContactRow.lastname = lastname
                ContactRow.ContactFullName = lastname
                ' Tax is not in this check, so a Tax row here only needs a last name, unlike in
                ' ContactsGrid. Bank rows take the correspondent account as middle name and the
                ' BIK as first name.
                If ContactRow.type_id = DBCommon.GetGuid(DBCommon.ContactType.Person) OrElse ContactRow.type_id = DBCommon.GetGuid(DBCommon.ContactType.Bank) Then
                    If ContactRow.type_id = DBCommon.GetGuid(DBCommon.ContactType.Bank) Then
                        ContactRow.middlename = digest.bank_korrschet
                        ContactRow.firstname = digest.bank_bik
                    End If
                    If String.IsNullOrEmpty(ContactRow.lastname) OrElse String.IsNullOrEmpty(ContactRow.firstname) Then EfrsbSetting = True
                Else
                    If String.IsNullOrEmpty(ContactRow.lastname) Then EfrsbSetting = True
                End If
                ContactDS.Contact.AddContactRow(ContactRow)
                ' Saved and logged before the optional edit form, so a cancel must delete the
                ' record and log that too, as below.
                ContactBO.Create(ContactDS, Nothing)
                ContactController.AddLogsForDataSet(ContactDS, "Создана запись ", CType(AMABaseController.Instance, MainController).AMAState.ManProcId, Nothing)
                If EfrsbSetting Then
                    eForm = EfrsbSetting
                End If
                If trollerRecordCreation AndAlso eForm Then
                    Dim cf As New ContactEditForm(True, ContactRow.contact_id, ManProcId, False, False)
                    ' Any result other than OK deletes the saved contact, logs the deletion under
                    ' the base ManProcId and returns Nothing.
                    If cf.ShowDialog <> Windows.Forms.DialogResult.OK Then

                        'удаляем контрагента если нажали кнопку Отменить 21.07.2021
                        BO.ContactBO.Delete(ContactRow.contact_id)
                        ContactController.AddLogsForDataSet(ContactDS, "Удалена запись ", ManProcId, Nothing)
                        Return Nothing
                    End If
                End If

                Return ContactRow

            End If
            ' Reached only when the analytics contact could not be resolved; nothing is created or
            ' logged.
            Return Nothing
        End Function
    End Class

End Namespace
