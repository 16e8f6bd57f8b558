''' <summary>
''' Ids of document templates (rows of the Document table) that the code opens by name. Each
''' enum keeps its own block of ids so that no two templates share one.
''' </summary>
Partial Module DBCommon

    ''' <summary>Notices of a creditors' meeting, by procedure stage and by kind of meeting.</summary>
    Public Enum NotifyAssemblyTemplate
        NotifyAssemblySupervision = &H2A01
        NotifyAssemblyExternal = &H2A02
        NotifyAssemblyRealization = &H2A03
        NotifyAssemblyBankrupct = &H2A04
        NotifyAssemblyGlobalRule = &H2A05
        NotifyAssemblyReorganization = &H2A06
        NotifyAssemblyAbsenteeObservation = &H2A07
        NotifyAssemblyAbsenteeExternal = &H2A08
        NotifyParticipants = &H2A09
        NotifyAssemblyForm546 = &H2A0A
        NotifyAssemblyMeetingForCompany = &H2A0B
        NotifyAssemblyMeetingForPerson = &H2A0C
        SroCreditors = &H2A0D
        NotifyNabludCreditor = &H2A0E
        NotifyRestructCreditor = &H2A0F
        NotifyBankrotCreditor = &H2A10
        NotifyVneshCreditor = &H2A11
        NotifyUippCreditor = &H2A12
    End Enum

    ''' <summary>Notices of a meeting of the debtor's workers, by procedure stage.</summary>
    Public Enum NotifyWorkerAssemblyTemplate
        NotifyWorkerAssemblySupervision = &H2A21
        NotifyWorkerAssemblyExternal = &H2A22
        NotifyWorkerAssemblyRealization = &H2A23
        NotifyWorkerAssemblyBanktucy = &H2A24
        NotifyWorkerAssemblyWorldRules = &H2A25
        NotifyWorkerAssemblyReorganization = &H2A26
    End Enum

    ''' <summary>Notices of an absentee meeting of the debtor's workers, by procedure stage.</summary>
    Public Enum NotifyWorkerAssemblyAbsenteeTemplate
        NotifyWorkerAssemblyAbsenteeSupervision = &H2A31
        NotifyWorkerAssemblyAbsenteeExternal = &H2A32
        NotifyWorkerAssemblyAbsenteeRealization = &H2A33
        NotifyWorkerAssemblyAbsenteeBankruptcy = &H2A34
        NotifyWorkerAssemblyAbsenteeWorldRules = &H2A35
        NotifyWorkerAssemblyAbsenteeReorganization = &H2A36
    End Enum

    ''' <summary>Notices of a meeting of the creditors' committee.</summary>
    Public Enum NotifyCommetteeAssemblyTemplate
        PhysicalPerson = &H2A41
        UnPhysicalPerson = &H2A42
    End Enum

    ''' <summary>Header documents of a report; Unknown when none is chosen.</summary>
    Public Enum HeaderDocumentId
        Unknown = 0
        Bankruptcy = &H2A51
        Creditor = &H2A52
        Debtor = &H2A53
        Persons = &H2A54
        Commissions = &H2A55
        Cases = &H2A56
    End Enum

    ''' <summary>Templates the letters and claims are generated from.</summary>
    Public Enum TplDocumentID
        MhkbI = &H2A61
        MhkbII = &H2A62
        NotificationAboutIntentionsToSal = &H2A63
        TemplateRequestBankruptFromRegistrant = &H2A64
        TemplateRequestCommentsFromRegistrant = &H2A65
        TemplateStayClaimFromLegal = &H2A66
        TemplateStayClaimFromRegistrant = &H2A67
        TplFAU_Jkh = &H2A68
        TplGAU_Jkh = &H2A69
        TplTextZPDJkh = &H2A6A
        UvedomlenieOPeredacheMnojjestvennyxPrav = &H2A6B
        submission0001_1_tpl_id = &H2A6C
        submission0001_tpl_id = &H2A6D
        submission0002_tpl_id = &H2A6E
        submission0003_tpl_id = &H2A6F
        tplAdminLawsuit_Jkh = &H2A70
    End Enum

End Module
