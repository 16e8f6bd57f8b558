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
        Appraisal = 36
        Approach = 37
        BalanceLiquidation_1 = 38
        BusinessActivity = 39
        ContractorClaimReview = 40
        CreditorClaim = 41
        CreditorClaimReportSubstitution = 42
        Egrip = 43
        FinancialState = 44
        Kommersant = 45
        MPU_CreditorClaim_ClosureAccount = 46
        MPU_CreditorClaim_ConclusionOfTreatyOfAssignmentOfRightOfClaim = 47
        MPU_CreditorClaim_Notifcation_RR = 48
        MPU_CreditorClaim_ObjectionsToClaimOfCreditor = 49
        MPU_CreditorClaim_RequestForLeaseAgreement = 50
        MPU_CreditorClaim_RequestForPayments = 51
        MPU_CreditorClaim_RequestInSFS = 52
        MPU_CreditorClaim_RequestInSRCN = 53
        MPU_CreditorClaim_RequestToCredit = 54
        MPU_CreditorClaim_RequestToHeadClearance = 55
        MPU_CreditorClaim_RequestToTreasurySecurities = 56
        MPU_CreditorClaim_SendRequestToKDHZeniBumagi = 57
        MPU_CreditorClaim_SendRequestToShelesgeologia = 58
        ObjectionToClaim = 59
        OrganizationMeeting = 60
        PostMortemAnalysis = 61
        Protocol = 62
        Rent = 63
        ReportNoticeUFRS_Forced = 64
        ReqForma1 = 65
        Right = 66
        Rosniidm = 67
        SB = 68
        SaleIntention = 69
        SendRequestInReestr = 70
        Snils = 71
        Third = 72
        TradeOrganizingReportsDebtor = 73
        Violations = 74
        ZhilisheFL = 75
        docs_and_info_from_debtor = 76
        movables_from_debtor = 77
        provedenie_complementiy = 78
        reguest_from_arbitr = 79
        submission = 80
        ИФНС = 81
    End Enum

End Module
