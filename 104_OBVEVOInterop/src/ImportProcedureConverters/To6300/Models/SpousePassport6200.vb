' Holds a spouse's passport fields as plain JSON strings, with no parsing or checks.
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Namespace OBVEVO.Interop.ImportProcedureConverters.To6300.Models
    Friend Class SpousePassport6200
        <JsonProperty("series")>
        Public Property Series As String

        <JsonProperty("number")>
        Public Property Number As String

        <JsonProperty("given")>
        Public Property Given As String

        <JsonProperty("code")>
        Public Property Code As String

        ''' <summary>
        ''' Bracketed because Date is a VB keyword; unlike DeathDate, the value stays an unparsed
        ''' string.
        ''' </summary>
        <JsonProperty("date")>
        Public Property [Date] As String
    End Class
End Namespace
