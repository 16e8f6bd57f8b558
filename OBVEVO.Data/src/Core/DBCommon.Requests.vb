''' <summary>The requests and letters a manager sends (MailOut.type_request).</summary>
Partial Module DBCommon

    ''' <summary>
    ''' The kinds of requests and letters as MailOut.type_request stores them: 0-35 are the
    ''' numbers of OBVEVO.Domain.PacketRequest.RequestTypeEnum, the kinds only the program's
    ''' forms name follow from 36 on; None and Undefined stand for no kind.
    ''' </summary>
    Public Enum RequestTypeEnum
        None = -1
        Undefined = -1
        Other = 0
        Account = 1
        Transport = 2
        BankRequest = 3
        RealEstate = 4
        SocialInsurance = 5
        PensionFund = 6
        Bailiffs = 7
        GIMS = 8
        Gostekhnadzor = 9
        Rosimushchestvo = 10
        Director = 11
        NotificationInFederalRegistrationService = 12
        Debtor = 13
        EGRN = 14
        RegistryOffice = 15
        BTI = 16
        Rospatent = 17
        Pawnshop = 18
        EmploymentService = 19
        Administration = 20
        Employer = 21
        Rostechnadzor = 22
        Aviation = 23
        BKI = 24
        NSIS = 25
        Regardie = 26
        UVM = 27
        EGRUL = 28
        Depositary = 29
        SecuritiesRegistrar = 30
        CKKI = 31
        PetitionToCourt = 32
        SFR = 33
        RequestBeIncludedInRCC = 34
        EGRN_FULL = 35
        Approach = 36
        CreditorClaim = 37
        MPU_CreditorClaim_ClosureAccount = 38
        MPU_CreditorClaim_ConclusionOfTreatyOfAssignmentOfRightOfClaim = 39
        MPU_CreditorClaim_Notifcation_RR = 40
        MPU_CreditorClaim_ObjectionsToClaimOfCreditor = 41
        MPU_CreditorClaim_RequestForLeaseAgreement = 42
        MPU_CreditorClaim_RequestForPayments = 43
        MPU_CreditorClaim_RequestInSFS = 44
        MPU_CreditorClaim_RequestInSRCN = 45
        MPU_CreditorClaim_RequestToCredit = 46
        MPU_CreditorClaim_RequestToHeadClearance = 47
        MPU_CreditorClaim_RequestToTreasurySecurities = 48
        MPU_CreditorClaim_SendRequestToKDHZeniBumagi = 49
        MPU_CreditorClaim_SendRequestToShelesgeologia = 50
        Rent = 51
        Right = 52
        SaleIntention = 53
        SendRequestInReestr = 54
        Third = 55
        docs_and_info_from_debtor = 56
        movables_from_debtor = 57
        provedenie_complementiy = 58
        reguest_from_arbitr = 59
        submission = 60
        ИФНС = 61
    End Enum

End Module
