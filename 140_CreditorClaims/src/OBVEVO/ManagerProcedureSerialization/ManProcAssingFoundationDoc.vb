' Carries the foundation document for assignment: its type plus date and court strings, under the
' same JSON keys as the begin and deceased documents.
Imports Newtonsoft.Json
Imports OBVEVO.Data.DBCommon

Namespace OBVEVO.ManagerProcedureSerialization
    Public Class ManProcAssingFoundationDoc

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
