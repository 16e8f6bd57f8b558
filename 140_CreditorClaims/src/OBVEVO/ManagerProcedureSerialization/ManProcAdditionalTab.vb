' Holds the fields of an additional tab as a Newtonsoft.Json shape, each member mapped to a
' camelCase key by its JsonProperty attribute. Public fields and properties are both serialized,
' so the mix makes no difference to the JSON. Nested objects are created eagerly, while strings
' start as Nothing.
Imports Newtonsoft.Json
Imports OBVEVO.Domain.Procedures

Namespace OBVEVO.ManagerProcedureSerialization
    Public Class ManProcAdditionalTab

        <JsonProperty("isEnterprise")>
        Public IsEnterprise As Boolean

        <JsonProperty("isDebug")>
        Public IsDebug As Boolean

        ''' <summary>
        ''' Created with New, so this serializes as an object rather than null even when nothing
        ''' sets it.
        ''' </summary>
        <JsonProperty("procedureType")>
        Public ProcedureType As New ManProcProcedureType

        ''' <summary>
        ''' Dates and money values here are plain strings; this class checks no format.
        ''' </summary>
        <JsonProperty("creditorRegistryCloseDate")>
        Public Property CreditorRegistryCloseDate As String

        <JsonProperty("creditorRegistryHolder")>
        Public Property CreditorRegistryHolder As New CreditorRegistryHolder

        ''' <summary>
        ''' The property is named Rosreestr but its key is rosReestr; the attribute, not the name,
        ''' sets the key.
        ''' </summary>
        <JsonProperty("rosReestr")>
        Public Property Rosreestr As New ManProcContact

        <JsonProperty("inventoryDebtorsProperty")>
        Public Property InventoryInfo As String

        <JsonProperty("appraisalDebtorsProperty")>
        Public Property EstimateInfo As String

        <JsonProperty("managerFee")>
        Public Property ManagerFee As String

        <JsonProperty("managerFeeDate")>
        Public Property ManagerFeeDate As String

        <JsonProperty("maskMailIn")>
        Public Property MaskMailIn As String

        <JsonProperty("maskMailOut")>
        Public Property MaskMailOut As String

        <JsonProperty("insuranceCompanyAdditional")>
        Public Property InsuranceCompanyAdditional As String

        <JsonProperty("insuranceDateNumberAdditional")>
        Public Property InsuranceDateNumberAdditional As String

        <JsonProperty("newsPaperPublishDate")>
        Public Property NewsPaperPublishDate As String

        <JsonProperty("showPrepareDataForPreviewButton")>
        Public Property ShowPrepareDataForPreviewButton As Boolean

        <JsonProperty("deposit")>
        Public Property Deposit As String

    End Class

End Namespace
