Namespace BO

    ''' <summary>
    ''' The grid a saved user filter belongs to. The member's name is the key the filters are
    ''' stored under (UserFilter.GetNamedCustomDBFilters(AMAFilterType.ToString())).
    ''' </summary>
    Public Enum AMAFilterTypes
        AccountTransactions
        AccountingIncome
        AccountingOutcome
        Contacts
        RegistryClaim
        RegistryClaimCurFilter
        RegistrCreditor
        MainControl
        BuildingFilter
        BuildingFilter1
        CreditorBuildingFilter
        DeptorsProperty
        Items
        WorkPlan
        MailIn
        MailOut
        MailRegistry
        MailAgreement
        MailOrder
        MailOther
    End Enum

End Namespace
