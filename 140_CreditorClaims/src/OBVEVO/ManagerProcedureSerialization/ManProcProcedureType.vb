' Describes a procedure type; IsClosed and IsCustom are strings, not booleans, so the JSON carries
' them as text values.
Imports Newtonsoft.Json

Namespace OBVEVO.ManagerProcedureSerialization
    Public Class ManProcProcedureType

        <JsonProperty("title")>
        Public Title As String

        <JsonProperty("shortTitle")>
        Public ShortTitle As String

        <JsonProperty("isClosed")>
        Public IsClosed As String

        <JsonProperty("isCustom")>
        Public IsCustom As String

        <JsonProperty("typeId")>
        Public TypeId As Guid

    End Class
End Namespace
