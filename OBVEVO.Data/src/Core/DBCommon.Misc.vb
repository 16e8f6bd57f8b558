Imports OBVEVO.Common.CS.DataMap

''' <summary>Smaller reference enums the forms, reports and exports share.</summary>
Partial Module DBCommon

    ''' <summary>
    ''' Registry states as CreditorRegistry.queue stores them: 1-3 in the registry, 41-45 out of it
    ''' (OUT_CONFIRMED..EXCLUDED_CONFIRMED is that range), 50 written off.
    ''' </summary>
    Public Enum CreditorRegistryState
        INCLUDE_WITHOUT_ANY_LAWSUIT = 1
        INCLUDE_WITH_LAWSUIT = 2
        CONFIRMED = 3
        OUT_CONFIRMED = 41
        OUT_CORRECT = 42
        OUT_REJECT = 43
        OUT_REJECT_CONFIRMED = 44
        EXCLUDED_CONFIRMED = 45
        LEAVE = 50
    End Enum

    ''' <summary>Parts of a claim, as CreditorClaim.part stores them.</summary>
    Public Enum ClaimPart
        ''' <summary>Secured by pledge: the only part a pledge can belong to.</summary>
        Main = 1
        Unsecured = 2
        ''' <summary>Moratorium interest.</summary>
        Percent = 3
        Penalty = 4
    End Enum

    ''' <summary>Where a citizen's cash and valuables are kept.</summary>
    Public Enum StorageType
        Self = 0
        Address = 1
        DepositSafeBox = 2
    End Enum

    ''' <summary>Access marks of a document or record.</summary>
    Public Enum SecurityLevels
        NotSet = 0
        Green = 1
        Orange = 2
        Red = 3
        Grey = 4
    End Enum

    ''' <summary>How often a contract is paid.</summary>
    Public Enum ContractRegularity
        OneTime = 0
        Monthly = 1
        Quarterly = 2
    End Enum

    ''' <summary>How an engaged person is paid.</summary>
    Public Enum PaymentType
        FixedSum = 0
        HourlyPay = 1
        FromCompletedWork = 2
        FromServicesRendered = 3
        FreeOfCharge = 4
        Percent = 5
    End Enum

    ''' <summary>The date a deadline of the work plan counts from.</summary>
    Public Enum Deadline
        BeforeMeeting = 1
        AfterMeeting = 2
        StartOfProcedure = 3
        EndOfProcedure = 4
        PublicationDate = 5
        ManagerAssigned = 6
        NextSessionDate = 7
    End Enum

    ''' <summary>Marks of an estate item (ItemList.tag).</summary>
    Public Enum AssetsTag
        All = -1
        None = 0
        Deposit = 1
        ToReturn = 2
        FA = 3
    End Enum

    ''' <summary>Kinds of a budget line.</summary>
    Public Enum BudgetItemExpense
        <CodeAndDescription("Income", "Доходы")>
        Income = 1
        <CodeAndDescription("Outcome", "Расходы")>
        Outcome = 2
        <CodeAndDescription("Deficit", "Итого")>
        Deficit = 3
    End Enum

    ''' <summary>Kinds of object a message of the message list points at.</summary>
    Public Enum MessageObjectType
        Assembly = 1
        News = 2
        Document = 3
        Contact = 4
        Manager = 5
        ElrolorMessage = 6
        ElrolorMessageGroup = 7
        FileDbMaintenance = 8
        ActionDocument = 9
        Reminder = 10
        AssemblyNotify = 11
        Elrolor = 12
        AnalyticsQuery = 13
        AccountBill = 14
        AssignedCaseArbitr = 15
    End Enum

    ''' <summary>Kinds of correspondence a task document is filed under.</summary>
    Public Enum TypeDocument
        mail_in = 1
        mail_out = 2
        mail_contract = 3
        mail_order = 4
        mail_other = 5
    End Enum

    ''' <summary>How a notice goes out.</summary>
    Public Enum MailType
        DocumentMail = 1
        OrderMail = 2
        OtherDocument = 3
        CourtDelivery = 4
    End Enum

    ''' <summary>Categories of the analytics service's search.</summary>
    Public Enum AnalyticsSearchCategories
        Предприятие = 1
        Банки = 2
        ГосударственныйОрган = 3
    End Enum

End Module

''' <summary>Kinds of documents, items and requests that forms pick from lists.</summary>
Partial Module DBCommon

    ''' <summary>Kinds of Document rows.</summary>
    Public Enum DocumentType
        Template = 0
        Report = 1
        Request = 2
        Confirm = 3
        GroupLetter = 4
        CreditorRegistry = 5
        DocumentOnBuilding = 6
        DeliveryIsExpected = 7
    End Enum

    ''' <summary>Kind of an estate group (ItemGroup.kind).</summary>
    Public Enum AssetsType
        Estate = 0
        Stock = 1
        ''' <summary>A node that sums groups of both kinds (the estate's grand total).</summary>
        Summary = 2
        ASSETS = Summary
    End Enum

    Public Enum MovableItemType
        Car = 1
        Truck = 2
        Agricultural = 3
        Moto = 4
        Air = 5
        Water = 6
        Other = 7
    End Enum

    Public Enum ImmovableItemType
        Land = 1
        House = 2
        Apartment = 3
        Garage = 4
        Other = 5
    End Enum

    Public Enum ValuablePropertyItemType
        Jewelry = 1
        Art = 2
        ProfessionalEquipment = 3
        Other = 4
    End Enum

    Public Enum CashItemType
        Money = 1
    End Enum

    ''' <summary>States of a claim in the registry.</summary>
    Public Enum CreditorClaimStatus
        Received = 1
        Excluded = 2
    End Enum

    ''' <summary>The part the claims of construction participants are kept under.</summary>
    Public Enum CreditorClaimPart
        Building = 5
    End Enum

    ''' <summary>States of a registry row in the exchange files: included, excluded as satisfied, excluded unexamined.</summary>
    Public Enum RegistryState
        VKL = 1
        ISKL_UDOV = 2
        ISKL_NERAS = 3
    End Enum

    Public Enum FoundationType
        FIRST_AC = 1
    End Enum

    ''' <summary>Operation kinds of the imported account statements (AccountTransaction.transaction_type).</summary>
    Public Enum AccountTransactionType
        atIncome = 1
        atOutcome = 2
        BeginingBalance = 5
    End Enum

    Public Enum AccountGroupEnum
        MainAccount = 1
        DepositAccount = 2
    End Enum

    Public Enum AccountCategory
        OwnerFund = 1
    End Enum

    Public Enum TabElementType
        Document = 1
    End Enum

    Public Enum OtherDocumentTypeEnum
        Correspondence = 1
    End Enum

    Public Enum MailOtherType
        Correspondence = 1
    End Enum

    Public Enum AppointmentDeadline
        NotSet = 0
    End Enum

    Public Enum AccountGroup
        pledge = 3
    End Enum

    ''' <summary>Where a debtor's former name is asked for.</summary>
    Public Enum DebtorNameRequestType
        Bailiffs = 1
        Courts = 2
    End Enum

End Module
