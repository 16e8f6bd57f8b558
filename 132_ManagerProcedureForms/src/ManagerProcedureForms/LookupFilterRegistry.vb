' Registers the application's lookup filters and defines the base, manager and debtor filter
' classes they build on. RegisterFilters fills the shared Lookup.LFilters slots with new filter
' instances. It then builds the Lookup.LSuiteFilters groups out of those same instances, so each
' single filter must be assigned before the arrays that reference it. Each concrete filter sets
' Title and Columns in its constructor and supplies rows through LoadData. LookupFilterBase adds
' helpers that read the current procedure context and turn a contact into full contact data with
' split address parts.
Imports OBVEVO.Interop
Imports OBVEVO.UIBase
Imports OBVEVO.UIBase.Lookup
Imports OBVEVO.Common.CS.UI.Grids
Imports OBVEVO.Data.BO
Imports OBVEVO.Data
Imports OBVEVO.Analytics.API
Imports OBVEVO.Analytics.Serialization
Imports OBVEVO.Common

Namespace ManagerProcedureForms
''' <summary>
''' Holds only the registration routine and keeps no state of its own.
''' </summary>
Public Class LookupFilterRegistry

    ''' <summary>
    ''' Each call replaces every registered filter with a fresh instance, so objects taken from
    ''' these slots before a repeated call stay the old ones.
    ''' </summary>
    Public Shared Sub RegisterFilters()

        Lookup.LFilters.Managers = New ManagersFilter
        Lookup.LFilters.DebtorsEnterprise = New EnterpriseDebtorsFilter
        Lookup.LFilters.DebtorsPhysical = New PhysicalDebtorsFilter

        Lookup.LFilters.Contacts = New ContactList(DBCommon.ContactType.Person)
        Lookup.LFilters.Creditors = New DebtorCreditors
        Lookup.LFilters.CreditorsInclude = New ProcedureCreditors
        Lookup.LFilters.AllCreditors = New ContactCreditors
        Lookup.LFilters.CreditorsRTK = New RtkCreditorRegistry
        Lookup.LFilters.CreditorsTT = New RttCreditorRegistry

        ' Each contact-type filter pairs a display title with one DBCommon.ContactType value, and
        ' all nine are gathered into ContactTypes below.
        Lookup.LFilters.ContactsPerson = New ContactTypeList("Физические лица", DBCommon.ContactType.Person)
        Lookup.LFilters.ContactsJudg = New ContactTypeList("Суды", DBCommon.ContactType.Court)
        Lookup.LFilters.ContactsCompany = New ContactTypeList("Организации", DBCommon.ContactType.Company)
        Lookup.LFilters.ContactsPress = New ContactTypeList("Печатные органы", DBCommon.ContactType.Press)
        Lookup.LFilters.ContactsOther = New ContactTypeList("Фискальные органы", DBCommon.ContactType.Other)
        Lookup.LFilters.ContactsBank = New ContactTypeList("Кредитные организации", DBCommon.ContactType.Bank)
        Lookup.LFilters.ContactsTax = New ContactTypeList("Налоговые органы", DBCommon.ContactType.Tax)
        Lookup.LFilters.ContactsCommissioner = New ContactTypeList("Уполномоченные органы", DBCommon.ContactType.Commissioner)
        Lookup.LFilters.ContactsSelfControl = New ContactTypeList("СРО", DBCommon.ContactType.SelfRegulatoryOrganization)
        ' These three filters differ only by title and by the one-letter code passed to
        ' AccountCategoryList.
        Lookup.LFilters.CategoriesExpences = New AccountCategoryList("Виды расходов", "E")
        Lookup.LFilters.CategoriesIncomes = New AccountCategoryList("Виды доходов", "I")
        Lookup.LFilters.CategoriesDebits = New AccountCategoryList("Цели расходов", "D")
        Lookup.LFilters.DeptorAccount = New BankAccountList
        Lookup.LFilters.Debitor = New DebtorDebtsList
        Lookup.LFilters.Building = New BuildingObjectList
        Lookup.LFilters.ReprByProc = New ProcedureRepresentatives
        Lookup.LFilters.Repr2 = New CurrentAssemblyParticipants
        Lookup.LFilters.Commitment = New CommitmentTypeList(False)

        Lookup.LFilters.ContactsBankInDeptorAccount = New BankList
        Lookup.LFilters.ContactsBankWithoutExisting = New CreditOrganizationList
        Lookup.LFilters.NewContacts = New ContactList2

        ' Reads the LFilters entries assigned above, so moving this line earlier would capture
        ' whatever those slots held before this call.
        Lookup.LSuiteFilters.ContactTypes = New LookupFilter() {LFilters.ContactsPerson, LFilters.ContactsJudg, LFilters.ContactsCompany, LFilters.ContactsPress, LFilters.ContactsOther, LFilters.ContactsBank, LFilters.ContactsTax, LFilters.ContactsCommissioner, LFilters.ContactsSelfControl}
        Lookup.LSuiteFilters.ContactsAndChildren = New ContactList(DBCommon.ContactType.Company)
        ' The parent contact list and ContactTypes share the same array and filter objects.
        Lookup.LSuiteFilters.ContactsAndChildren.Children = Lookup.LSuiteFilters.ContactTypes

        ' CC and CCD reuse the existing ContactsAndChildren, creditor and enterprise debtor
        ' instances rather than new ones, so they also depend on the assignments above.
        Lookup.LSuiteFilters.CC = New LookupFilter() {Lookup.LSuiteFilters.ContactsAndChildren, Lookup.LFilters.Creditors}
        Lookup.LSuiteFilters.CCD = New LookupFilter() {Lookup.LSuiteFilters.ContactsAndChildren, Lookup.LFilters.Creditors, Lookup.LFilters.DebtorsEnterprise}
    End Sub
End Class


''' <summary>
''' Default filter that yields no rows; subclasses override LoadData and can use the context and
''' contact helpers.
''' </summary>
Public Class LookupFilterBase
    Inherits LookupFilter


    ''' <summary>
    ''' Загружаем данные для выпадающих списков
    ''' </summary>
    Public Overrides Function LoadData() As DataTable
        Return Nothing
    End Function

    ''' <summary>
    ''' Copies ManProcId, DeptorID and ProcedureID from the main controller's AMAState and ManagerID
    ''' from WorkspaceState.CurrentManagerId. When the running controller is not a MainController,
    ''' nothing is assigned and the fields keep their previous values.
    ''' </summary>
    Protected Sub LoadContextIds()
        If TypeOf AMABaseController.Instance Is MainController Then
            ManProcId = DirectCast(AMABaseController.Instance, MainController).AMAState.ManProcId
            ManagerID = WorkspaceState.CurrentManagerId
            DeptorID = DirectCast(AMABaseController.Instance, MainController).AMAState.DebtorID
            ProcedureID = DirectCast(AMABaseController.Instance, MainController).AMAState.ProcedureID
        End If
    End Sub


    ''' <summary>
    ''' Prefers the record the contact API returns for contact.id. When that is Nothing, a
    ''' ContactFull is built from the lite contact by copying id, address, addressf, date_reg, fio,
    ''' title, stitle, inn, ogrn, okpo and region, and every other field keeps its default.
    ''' </summary>
    Public Function ResolveContact(ByVal contact As ContactLite) As ContactFull
        Dim result As ContactFull

        Dim info As ContactFull = ContactAPI.Instance.GetInfoByContragent(contact.id)
        If IsNothing(info) Then
            info = New ContactFull
            info.id = contact.id
            info.address = contact.address
            info.addressf = contact.addressf
            info.date_reg = contact.date_reg
            info.fio = contact.fio
            info.inn = contact.inn
            info.ogrn = contact.ogrn
            info.okpo = contact.okpo
            info.region = contact.region
            info.stitle = contact.stitle
            info.title = contact.title
        End If

        If IsNothing(info) Then
            Alert.Info(Nothing, "Данные не были получены")
            result = Nothing
        Else
            result = info
        End If

        Return result
    End Function

    ''' <summary>
    ''' Parses contact.address and contact.addressf into post index, region, city and street parts
    ''' through Parser. An empty source string leaves its four ByRef outputs as the caller passed
    ''' them.
    ''' </summary>
    Protected Sub SplitAddresses(ByVal contact As ContactFull, ByRef postIndex As String, ByRef region As String, ByRef city As String, ByRef address As String, ByRef factPostIndex As String, ByRef factRegion As String, ByRef factCity As String, ByRef factAddress As String)
        If Not String.IsNullOrEmpty(contact.address) Then
            postIndex = Parser.GetPostIndex(contact.address)
            region = Parser.GetRegion(contact.address)
            city = Parser.GetCity(contact.address)
            address = Parser.GetAddress(contact.address)
        End If
        If Not String.IsNullOrEmpty(contact.addressf) Then
            factPostIndex = Parser.GetPostIndex(contact.addressf)
            factRegion = Parser.GetRegion(contact.addressf)
            factCity = Parser.GetCity(contact.addressf)
            factAddress = Parser.GetAddress(contact.addressf)
        End If
        ' String + treats Nothing as empty, so this holds only when none of the four fact parts
        ' has text. For example, if address is filled, addressf is empty and the fact arguments
        ' are empty, the fact parts become copies of the address parts.
        If String.IsNullOrEmpty(factPostIndex + factRegion + factCity + factAddress) Then
            factPostIndex = postIndex
            factRegion = region
            factCity = city
            factAddress = address
        End If
    End Sub
End Class

''' <summary>
''' Lists every manager from ManagerBO, sorted ascending by last name, which is the only column
''' given a sort direction and order index 0.
''' </summary>
Public Class ManagersFilter
    Inherits LookupFilterBase

    Public Sub New()
        Title = "АУ"
        Columns = {New ColumnInfo("lastname", "Фамилия", 100, True, True, GridColumnTypes.String, Xceed.Grid.SortDirection.Ascending, 0), _
                   New ColumnInfo("firstname", "Имя", 100, True, True, GridColumnTypes.String), _
                   New ColumnInfo("middlename", "Отчество", 100, True, True, GridColumnTypes.String), _
                   New ColumnInfo("a_index", String.Empty, 100, True, False, GridColumnTypes.String), _
                   New ColumnInfo("a_region", String.Empty, 100, True, False, GridColumnTypes.String), _
                   New ColumnInfo("a_city", String.Empty, 100, True, False, GridColumnTypes.String), _
                   New ColumnInfo("a_address", String.Empty, 100, True, False, GridColumnTypes.String), _
                   New ColumnInfo("inn", String.Empty, 100, True, False, GridColumnTypes.String)}
    End Sub


    Public Overrides Function LoadData() As DataTable
        Return ManagerBO.GetAll(Nothing).Manager
    End Function
End Class

''' <summary>
''' Has the same grid columns as PhysicalDebtorsFilter and differs only in title and row condition.
''' </summary>
Public Class EnterpriseDebtorsFilter
    Inherits LookupFilterBase

    Public Sub New()
        Title = "Предприятия"
        Columns = {New ColumnInfo("name", "Наименование", 100, True, True, GridColumnTypes.String, Xceed.Grid.SortDirection.Ascending, 0), _
                    New ColumnInfo("inn", String.Empty, 100, True, False, GridColumnTypes.String), _
                   New ColumnInfo("ogrn", String.Empty, 100, True, False, GridColumnTypes.String), _
                    New ColumnInfo("a_address", String.Empty, 100, True, False, GridColumnTypes.String), _
                    New ColumnInfo("city", String.Empty, 100, True, False, GridColumnTypes.String), _
                    New ColumnInfo("region1", String.Empty, 100, True, False, GridColumnTypes.String), _
                    New ColumnInfo("post_index", String.Empty, 100, True, False, GridColumnTypes.String), _
                    New ColumnInfo("a_address2", String.Empty, 100, True, False, GridColumnTypes.String), _
                    New ColumnInfo("city2", String.Empty, 100, True, False, GridColumnTypes.String), _
                    New ColumnInfo("post_index2", String.Empty, 100, True, False, GridColumnTypes.String), _
                    New ColumnInfo("region2", String.Empty, 100, True, False, GridColumnTypes.String)}
    End Sub

    Public Overrides Function LoadData() As DataTable
        ' The IS NULL branch is needed because a <> comparison against NULL is not true in SQL.
        ' With it, this condition and the physical debtor condition together cover every debtor
        ' row exactly once.
        Return DeptorBO.GetAllByFilter(False, " WHERE D.category <> 'Физическое лицо' OR D.category IS NULL").Deptor
    End Function
End Class
Public Class PhysicalDebtorsFilter
    Inherits LookupFilterBase

    Public Sub New()
        Title = "Гражданин"
        Columns = {New ColumnInfo("name", "Наименование", 100, True, True, GridColumnTypes.String, Xceed.Grid.SortDirection.Ascending, 0), _
                   New ColumnInfo("inn", String.Empty, 100, True, False, GridColumnTypes.String), _
                   New ColumnInfo("ogrn", String.Empty, 100, True, False, GridColumnTypes.String), _
                    New ColumnInfo("a_address", String.Empty, 100, True, False, GridColumnTypes.String), _
                    New ColumnInfo("city", String.Empty, 100, True, False, GridColumnTypes.String), _
                    New ColumnInfo("region1", String.Empty, 100, True, False, GridColumnTypes.String), _
                    New ColumnInfo("post_index", String.Empty, 100, True, False, GridColumnTypes.String), _
                    New ColumnInfo("a_address2", String.Empty, 100, True, False, GridColumnTypes.String), _
                    New ColumnInfo("city2", String.Empty, 100, True, False, GridColumnTypes.String), _
                    New ColumnInfo("post_index2", String.Empty, 100, True, False, GridColumnTypes.String), _
                    New ColumnInfo("region2", String.Empty, 100, True, False, GridColumnTypes.String)}
    End Sub
    Public Overrides Function LoadData() As DataTable
        ' Matches only an exact category equal to the literal; rows with a NULL category go to the
        ' enterprise list instead.
        Return DeptorBO.GetAllByFilter(False, " WHERE D.category = 'Физическое лицо'").Deptor
    End Function
End Class
End Namespace
