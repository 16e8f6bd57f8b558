' Carries a spouse's death details for JSON, with DeathDate read and written through DateConverter
' and the document kind defaulting to a death-certificate title.
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports OBVEVO.Domain.Converters.JsonConverters

Namespace OBVEVO.Interop.ImportProcedureConverters.To6300.Models
    Friend Class SpouseDeathDataEntryModel6200
        <JsonProperty("deathDate")>
        <JsonConverter(GetType(DateConverter))>
        Public Property DeathDate As Date?

        ''' <summary>
        ''' The default holds only when the JSON omits the key; an explicit null in the input
        ''' replaces it.
        ''' </summary>
        <JsonProperty("document")>
        Public Property Document As String = "Свидетельство о смерти"

        <JsonProperty("documentGenitive")>
        Public Property DocumentGenitive As String

        <JsonProperty("series")>
        Public Property Series As String

        <JsonProperty("number")>
        Public Property Number As String

        ''' <summary>Кем выдано</summary>
        <JsonProperty("given")>
        Public Property Given As String
    End Class
End Namespace
