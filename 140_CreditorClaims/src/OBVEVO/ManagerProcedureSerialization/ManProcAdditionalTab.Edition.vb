Imports Newtonsoft.Json

Namespace OBVEVO.ManagerProcedureSerialization
    Partial Public Class ManProcAdditionalTab

        ''' <summary>The PRO+ edition flag the additional tab is filled with, beside IsEnterprise.</summary>
        <JsonProperty("isProPlus")>
        Public IsProPlus As Boolean
    End Class
End Namespace
