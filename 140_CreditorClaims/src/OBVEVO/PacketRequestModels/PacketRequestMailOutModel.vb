' Serializable mail-out packet request body, carrying the recipients and a measure report type
' under the given JSON names.
Imports Newtonsoft.Json
Imports OBVEVO.RecipientsSerialization

Namespace OBVEVO.PacketRequestModels
    Public Class PacketRequestMailOutModel
        <JsonProperty("recipients")>
        Public Recipients As RecipientsModel()

        <JsonProperty("measureReportType")>
        Public MeasureReportType As App.Tuples.RequestDescriptionBuilder.SpouseRelation

    End Class
End Namespace
