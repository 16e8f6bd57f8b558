' Holds a spouse's former last, first and middle names, each mapped directly to a camel-case JSON
' key.
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Namespace OBVEVO.Interop.ImportProcedureConverters.To6300.Models
    Friend Class SpousePreviousFio6200
        <JsonProperty("lastName")>
        Public Property LastName As String

        <JsonProperty("firstName")>
        Public Property FirstName As String

        <JsonProperty("middleName")>
        Public Property MiddleName As String
    End Class
End Namespace
