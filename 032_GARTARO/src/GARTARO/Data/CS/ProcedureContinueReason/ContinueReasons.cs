using System;

namespace GARTARO.Data.CS.ProcedureContinueReason
{
    /// <summary>
    /// Reasons to extend a receivership (КП); the dialog ORs one flag per ticked box, group boxes included.
    /// </summary>
    [Flags]
    public enum ContinueReasonKP
    {
        None = 0,
        Nothing = None,
        CheckLocationProblem = 1,
        SearchProperty = 2,
        NeedAuction = 4,
        NeedRepeatAuction = 8,
        NeedExtraTimeForAuction = 16,
        ChallengingDeals = 32,
        SubsidiaryConsider = 64,
        NotPayCreditors = 128,
        ReleasePerformance = 256,
        Custom = 512,
        NotFinishedKMActivites = 1024,
        NotFinishedSaleProperty = 2048,
    }

    /// <summary>
    /// Reasons to extend a property realization or restructuring (РИ); one flag per ticked box.
    /// </summary>
    [Flags]
    public enum ContinueReasonRI
    {
        None = 0,
        Nothing = None,
        NoResponse = 1,
        MeasuresForSearchProperty = 2,
        AccessProperty = 4,
        DivisionAcquiredProperty = 8,
        RealizationProperty = 16,
        ImpossibleAnalyzeDeals = 32,
        ChallengingDeals = 64,
        CreditorsMeeting = 128,
        ClaimNotConsidered = 256,
        NotPayCreditors = 512,
        ReleasePerformance = 1024,
        Custom = 2048,
    }
}
