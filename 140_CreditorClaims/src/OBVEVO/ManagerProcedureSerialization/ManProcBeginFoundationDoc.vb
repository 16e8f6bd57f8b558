' Carries the begin foundation document; its four keys match the assign and deceased documents,
' and unset strings serialize as null under default settings.
Imports Newtonsoft.Json
Imports OBVEVO.Data.DBCommon

Namespace OBVEVO.ManagerProcedureSerialization
    Public Class ManProcBeginFoundationDoc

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
