' Shared slots of LookupFilter, one per kind of list (managers, debtors, creditors, contacts by
' kind, categories, accounts and others). Every slot starts as Nothing. Whatever hands a slot to a
' lookup control must assign it first, because filling the control calls LoadData on it.
Namespace Lookup
Public Class LFilters
    Public Shared Managers As LookupFilter
    Public Shared DebtorsEnterprise As LookupFilter
    Public Shared DebtorsPhysical As LookupFilter
    Public Shared Contacts As LookupFilter
    Public Shared NewContacts As LookupFilter
    Public Shared Creditors As LookupFilter
    Public Shared CreditorsInclude As LookupFilter
    Public Shared AllCreditors As LookupFilter
    Public Shared CreditorsRTK As LookupFilter
    Public Shared CreditorsTT As LookupFilter

    Public Shared ContactsPerson As LookupFilter
    Public Shared ContactsJudg As LookupFilter
    Public Shared ContactsCompany As LookupFilter
    Public Shared ContactsPress As LookupFilter
    Public Shared ContactsOther As LookupFilter
    Public Shared ContactsBank As LookupFilter
    Public Shared ContactsTax As LookupFilter
    Public Shared ContactsCommissioner As LookupFilter
    Public Shared ContactsSelfControl As LookupFilter

    Public Shared CategoriesExpences As LookupFilter
    Public Shared CategoriesIncomes As LookupFilter
    Public Shared CategoriesDebits As LookupFilter
    Public Shared DeptorAccount As LookupFilter
    Public Shared Debitor As LookupFilter
    Public Shared Building As LookupFilter
    Public Shared ReprByProc As LookupFilter
    Public Shared Repr2 As LookupFilter

    Public Shared Commitment As LookupFilter

    ''' <summary>
    ''' Two bank-contact variants. Both are typed only as the abstract LookupFilter, so how they
    ''' differ depends entirely on the subclass instance assigned to each.
    ''' </summary>
    Public Shared ContactsBankInDeptorAccount As LookupFilter
    Public Shared ContactsBankWithoutExisting As LookupFilter
End Class
End Namespace
