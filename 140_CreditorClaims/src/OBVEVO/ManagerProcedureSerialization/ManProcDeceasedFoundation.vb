' Carries the deceased foundation document with the same four keys as the begin and assign
' documents; FoundationType uses the shared Domain document type.
Imports Newtonsoft.Json
Imports OBVEVO.Data.DBCommon

Namespace OBVEVO.ManagerProcedureSerialization
    Public Class ManProcDeceasedFoundation

        <JsonProperty("foundationType")>
        Public FoundationType As OBVEVO.Domain.ManagerProcedure.DocumentOnInproductionProcedure

        <JsonProperty("docDate")>
        Public DocDate As String

        <JsonProperty("resoluteDate")>
        Public ResoluteDate As String

        <JsonProperty("appealCourt")>
        Public AppealCourt As String

    End Class
End Namespace
