Partial Public Class Settings

    ''' <summary>
    ''' Templates of the register of claims before the liquidation quota (document 482): the full
    ''' register and the extract for one creditor, two of the documents the generator marks as
    ''' creditor registers.
    ''' </summary>
    Public Shared ReadOnly PRIOR_LIQUIDATION_QUOTA_REGISTRY As Guid = Util.ConvertLongToGuid(481)
    Public Shared ReadOnly PRIOR_LIQUIDATION_QUOTA_REGISTRY_EXTRACT As Guid = Util.ConvertLongToGuid(483)

End Class
