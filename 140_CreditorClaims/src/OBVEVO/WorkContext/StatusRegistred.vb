' Enumerates registration states; members are implicitly numbered 0 to 5 in order.
Namespace OBVEVO.WorkContext
    Public Enum StatusRegistred
        NotRegistred
        IsSupported
        IsSupportedExpired
        NotSupported
        PureTrial
        PureTrialExpired
    End Enum

End Namespace
