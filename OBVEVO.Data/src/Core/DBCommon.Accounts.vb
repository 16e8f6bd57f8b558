''' <summary>Reference enums of accounts, operations and correspondence.</summary>
Partial Module DBCommon

    ''' <summary>Kinds of account operation, as AccountTransaction.transaction_type stores them.</summary>
    Public Enum AccountingTypeEnum
        None = 0
        Income = 1
        Outcome = 2
        ''' <summary>Between two accounts of the procedure: one outgoing and one incoming row.</summary>
        Transfer = 3
        Correction = 4
        ''' <summary>The opening zero operation every account gets when it is created.</summary>
        Zero = 5
    End Enum

    ''' <summary>
    ''' What a debtor account is appointed for (DeptorAccount.account_type), numbered as 032's
    ''' debtor-account code reads it. OwnFunds (the AU's own funds) has no purpose of its own: the
    ''' forms take it for an account without one.
    ''' </summary>
    Public Enum AccountTypeEnum
        All = -1
        Undefined = 0
        OwnFunds = 0
        Main = 1
        Earnest = 2
        Pledge = 3
        RewardAU = 4
        ClaimsRepayments = 5
        ConfiscatedBuilding = 6
    End Enum

    ''' <summary>Kinds of correspondence: one register and one file-storage folder each.</summary>
    Public Enum MailTypeEnum
        Undefined = 0
        MailIn = 1
        MailOut = 2
        MailAgreement = 3
        MailOrder = 4
        MailOther = 5
    End Enum

End Module
