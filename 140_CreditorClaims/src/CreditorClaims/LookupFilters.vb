' Fills the shared lookup registries with the filter objects this module uses, and defines several
' of those filters. RegisterFilters assigns the LFilters slots one by one, then builds
' LSuiteFilters groups from the instances it has just stored, so the same object appears both
' alone and inside suites. ContactFilterBase holds helpers shared by the contact filters: reading
' the current manager, debtor and procedure from the main controller, turning a short contact
' record into a full one, and splitting addresses into parts. ManagerFilter, EnterpriseFilter and
' PersonFilter each set a title and grid columns in their constructor and return their rows from
' LoadData.
Imports OBVEVO.UIBase.Lookup

Namespace CreditorClaims
Public Class FilterRegistry

    ''' <summary>
    ''' Must run before any code reads LFilters or LSuiteFilters. Each call replaces every slot it
    ''' sets with a fresh instance, so anything that kept a filter from an earlier call still holds
    ''' the old object.
    ''' </summary>
    Public Shared Sub RegisterFilters()

        LFilters.Managers = New ManagerFilter
        LFilters.DebtorsEnterprise = New EnterpriseFilter
        LFilters.DebtorsPhysical = New PersonFilter

        ' Contacts uses the person contact type, unlike ContactsAndChildren further down, which is
        ' created with the company type.
        LFilters.Contacts = New ContactsGrid(OBVEVO.Data.DBCommon.ContactType.Person)
        LFilters.Creditors = New DeptorCreditorsGrid
        LFilters.CreditorsInclude = New CreditorsFullNameGrid
        LFilters.AllCreditors = New ProcedureCreditorsGrid
        LFilters.CreditorsRTK = New RtkCreditorsGrid
        LFilters.CreditorsTT = New TtCreditorsGrid

        ' Each ContactTypeGrid pairs a display caption with a ContactType value. These nine are
        ' later gathered, in this order, into LSuiteFilters.ContactTypes.
        LFilters.ContactsPerson = New ContactTypeGrid("Физические лица", OBVEVO.Data.DBCommon.ContactType.Person)
        LFilters.ContactsJudg = New ContactTypeGrid("Суды", OBVEVO.Data.DBCommon.ContactType.Court)
        LFilters.ContactsCompany = New ContactTypeGrid("Организации", OBVEVO.Data.DBCommon.ContactType.Company)
        LFilters.ContactsPress = New ContactTypeGrid("Печатные органы", OBVEVO.Data.DBCommon.ContactType.Press)
        LFilters.ContactsOther = New ContactTypeGrid("Фискальные органы", OBVEVO.Data.DBCommon.ContactType.Other)
        LFilters.ContactsBank = New ContactTypeGrid("Кредитные организации", OBVEVO.Data.DBCommon.ContactType.Bank)
        LFilters.ContactsTax = New ContactTypeGrid("Налоговые органы", OBVEVO.Data.DBCommon.ContactType.Tax)
        LFilters.ContactsCommissioner = New ContactTypeGrid("Уполномоченные органы", OBVEVO.Data.DBCommon.ContactType.Commissioner)
        LFilters.ContactsSelfControl = New ContactTypeGrid("СРО", OBVEVO.Data.DBCommon.ContactType.SelfRegulatoryOrganization)

        ' The three category lists differ only in the caption and the one-letter code passed to
        ' CategoryList.
        LFilters.CategoriesExpences = New CategoryList("Виды расходов", "E")
        LFilters.CategoriesIncomes = New CategoryList("Виды доходов", "I")
        LFilters.CategoriesDebits = New CategoryList("Цели расходов", "D")

        LFilters.DeptorAccount = New BankAccountsList
        LFilters.Debitor = New DebtorsGrid
        LFilters.Building = New BuildingObjectsList
        LFilters.ReprByProc = New ProcedureRepresentativesGrid
        LFilters.Repr2 = New CurrentAssemblyMembersGrid
        LFilters.Commitment = New CommitmentTypesList(False)
        LFilters.ContactsBankInDeptorAccount = New BanksList
        LFilters.ContactsBankWithoutExisting = New CreditOrganizationsList
        LFilters.NewContacts = New PrimaryDataList

        ' This array must be built after the ContactType grids above are assigned. It copies
        ' whatever references the slots hold at this point, so building it earlier would fill it
        ' with Nothing or with older objects.
        LSuiteFilters.ContactTypes = New LookupFilter() _
                                               {
                                                   LFilters.ContactsPerson,
                                                   LFilters.ContactsJudg,
                                                   LFilters.ContactsCompany,
                                                   LFilters.ContactsPress,
                                                   LFilters.ContactsOther,
                                                   LFilters.ContactsBank,
                                                   LFilters.ContactsTax,
                                                   LFilters.ContactsCommissioner,
                                                   LFilters.ContactsSelfControl
                                               }

        ' Children is set from ContactTypes when this object is created, so this statement must
        ' come after that array is built.
        LSuiteFilters.ContactsAndChildren = New ContactsGrid(OBVEVO.Data.DBCommon.ContactType.Company) _
                                             With {.Children = LSuiteFilters.ContactTypes}

        ' CC and CCD reuse the same ContactsAndChildren and Creditors instances. CCD adds the
        ' enterprise debtor filter as a third entry.
        LSuiteFilters.CC = New LookupFilter() _
                                     {
                                         LSuiteFilters.ContactsAndChildren,
                                         LFilters.Creditors
                                     }

        LSuiteFilters.CCD = New LookupFilter() _
                                      {
                                          LSuiteFilters.ContactsAndChildren,
                                          LFilters.Creditors,
                                          LFilters.DebtorsEnterprise
                                      }

    End Sub

End Class

Public Class ContactFilterBase
    Inherits LookupFilter

#Region " Ctor "

    Public Sub New()

    End Sub

#End Region ' Ctor

#Region " Overridden methods "
    ''' <summary>
    ''' The base version yields Nothing. ManagerFilter, EnterpriseFilter and PersonFilter override
    ''' it with their own query.
    ''' </summary>
    Public Overrides Function LoadData() As System.Data.DataTable

        Return Nothing

    End Function
#End Region ' Overridden methods

#Region " Helpers "

    ''' <summary>
    ''' Copies four identifiers from the active MainController state. When the controller is of
    ''' another type, nothing is assigned and the fields keep the values they already held.
    ''' </summary>
    Protected Sub LoadContext()

        If TypeOf OBVEVO.UIBase.AMABaseController.Instance Is MainController Then
            ManProcId = DirectCast(OBVEVO.UIBase.AMABaseController.Instance, MainController).AMAState.ManProcId
            ' ManagerID is read from WorkspaceState.CurrentManagerId, not from the controller's
            ' AMAState like the other three identifiers.
            ManagerID = WorkspaceState.CurrentManagerId
            DeptorID = DirectCast(OBVEVO.UIBase.AMABaseController.Instance, MainController).AMAState.DebtorID
            ProcedureID = DirectCast(OBVEVO.UIBase.AMABaseController.Instance, MainController).AMAState.ProcedureID
        End If

    End Sub

    ''' <summary>
    ''' Asks ContactAPI for the full record by the short contact's id. When that returns Nothing, it
    ''' builds a ContactFull by copying the eleven matching fields from the short record.
    ''' cPartyShort must not be Nothing, because its id is read first.
    ''' </summary>
    Public Function ResolveContact(cPartyShort As OBVEVO.Analytics.Serialization.ContactLite) As OBVEVO.Analytics.Serialization.ContactFull

        Dim ContactFull = OBVEVO.Analytics.API.ContactAPI.Instance.GetInfoByContragent(cPartyShort.id)

        If IsNothing(ContactFull) Then
            ContactFull = New OBVEVO.Analytics.Serialization.ContactFull()
            ContactFull.id = cPartyShort.id
            ContactFull.address = cPartyShort.address
            ContactFull.addressf = cPartyShort.addressf
            ContactFull.date_reg = cPartyShort.date_reg
            ContactFull.fio = cPartyShort.fio
            ContactFull.inn = cPartyShort.inn
            ContactFull.ogrn = cPartyShort.ogrn
            ContactFull.okpo = cPartyShort.okpo
            ContactFull.region = cPartyShort.region
            ContactFull.stitle = cPartyShort.stitle
            ContactFull.title = cPartyShort.title
        End If

        If IsNothing(ContactFull) Then
            OBVEVO.Common.Alert.Info(Nothing, "Данные не были получены")
        Else
            Return ContactFull
        End If

        Return Nothing

    End Function

    ''' <summary>
    ''' Splits address and addressf into post index, region, city and street parts using the common
    ''' Parser. The plain outputs come from address and the F-suffixed ones from addressf. An output
    ''' is written only when its source string is non-empty; otherwise the caller's value is kept.
    ''' </summary>
    Protected Sub ExtractAddresses(ByVal ContactFull As OBVEVO.Analytics.Serialization.ContactFull,
                    ByRef postIndex As String, ByRef region As String,
                    ByRef city As String, ByRef address As String,
                    ByRef postIndexF As String, ByRef regionF As String,
                    ByRef cityF As String, ByRef addressF As String)

        ' N почтовый индекс, регион, город, улица
        If Not String.IsNullOrEmpty(ContactFull.address) Then

            postIndex = OBVEVO.Common.Parser.GetPostIndex(ContactFull.address)
            region = OBVEVO.Common.Parser.GetRegion(ContactFull.address)
            city = OBVEVO.Common.Parser.GetCity(ContactFull.address)
            address = OBVEVO.Common.Parser.GetAddress(ContactFull.address)

        End If

        ' FPr почтовый индекс, регион, город, улица
        If Not String.IsNullOrEmpty(ContactFull.addressf) Then

            postIndexF = OBVEVO.Common.Parser.GetPostIndex(ContactFull.addressf)
            regionF = OBVEVO.Common.Parser.GetRegion(ContactFull.addressf)
            cityF = OBVEVO.Common.Parser.GetCity(ContactFull.addressf)
            addressF = OBVEVO.Common.Parser.GetAddress(ContactFull.addressf)

        End If

        ' If all four F parts are empty or Nothing at this point, they take the parsed address
        ' parts. For example, with addressf empty and empty F variables passed in, postIndexF ends
        ' up equal to postIndex. Non-empty F values passed in by the caller block this fallback
        ' even when addressf is empty.
        If String.IsNullOrEmpty(postIndexF & regionF & cityF & addressF) Then

            postIndexF = postIndex
            regionF = region
            cityF = city
            addressF = address

        End If

    End Sub

#End Region ' Helpers

End Class



Public Class ManagerFilter
    Inherits ContactFilterBase

#Region " Ctor "

    Public Sub New()

        Title = "АУ"

        ' Only the first column has an ascending sort with index 0. The three name columns have
        ' captions, while the address and inn columns get an empty caption and False where the
        ' captioned ones pass True.
        Columns =
            {
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("lastname", "Фамилия", 100, True, True, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String, Xceed.Grid.SortDirection.Ascending, 0),
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("firstname", "Имя", 100, True, True, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String),
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("middlename", "Отчество", 100, True, True, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String),
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("a_index", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String),
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("a_region", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String),
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("a_city", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String),
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("a_address", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String),
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("inn", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String)
            }

    End Sub

#End Region ' Ctor

#Region " Overridden methods "

    Public Overrides Function LoadData() As System.Data.DataTable

        ' GetAll is called with Nothing, and the Manager table of the result feeds the grid.
        Return OBVEVO.Data.BO.ManagerBO.GetAll(Nothing).Manager

    End Function

#End Region ' Overridden methods

End Class

Public Class EnterpriseFilter
    Inherits ContactFilterBase

#Region " Ctor "

    Public Sub New()

        Title = "Предприятия"

        ' Same column layout as PersonFilter. The two filters differ only in their title and WHERE
        ' condition.
        Columns =
            {
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("name", "Наименование", 100, True, True, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String, Xceed.Grid.SortDirection.Ascending, 0),
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("inn", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String),
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("ogrn", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String),
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("a_address", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String),
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("city", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String),
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("region1", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String),
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("post_index", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String),
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("a_address2", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String),
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("city2", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String),
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("post_index2", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String),
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("region2", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String)
            }

    End Sub

#End Region ' Ctor

#Region " Overridden methods "

    Public Overrides Function LoadData() As System.Data.DataTable

        ' The IS NULL branch is needed because a NULL category fails the <> test in SQL. With it,
        ' every debtor row falls into exactly one of EnterpriseFilter and PersonFilter, and rows
        ' with no category count as enterprises.
        Return OBVEVO.Data.BO.DeptorBO.GetAllByFilter(False, " WHERE D.category <> 'Физическое лицо' OR D.category IS NULL").Deptor

    End Function

#End Region ' Overridden methods

End Class

Public Class PersonFilter
    Inherits ContactFilterBase

#Region " Ctor "

    Public Sub New()

        Title = "Гражданин"

        Columns =
            {
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("name", "Наименование", 100, True, True, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String, Xceed.Grid.SortDirection.Ascending, 0),
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("inn", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String),
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("ogrn", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String),
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("a_address", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String),
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("city", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String),
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("region1", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String),
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("post_index", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String),
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("a_address2", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String),
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("city2", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String),
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("post_index2", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String),
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("region2", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String)
            }

    End Sub

#End Region ' Ctor

#Region " Overridden methods "

    Public Overrides Function LoadData() As System.Data.DataTable

        ' Exact match on the category that EnterpriseFilter excludes. Rows whose category is NULL
        ' are not returned here.
        Return OBVEVO.Data.BO.DeptorBO.GetAllByFilter(False, " WHERE D.category = 'Физическое лицо'").Deptor

    End Function

#End Region ' Overridden methods

End Class

End Namespace
