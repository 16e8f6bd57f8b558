' Records one team contract entry: an id, a contact name, and the payment and contract dates as
' unvalidated strings, plus a ContractExtended flag that defaults to False.
Imports Newtonsoft.Json

Namespace OBVEVO.ManagerProcedureSerialization
    Public Class ManProcTeamItem

        <JsonProperty("id")>
        Public Id As Guid

        <JsonProperty("dateOfConclusionOfTheContract")>
        Public DateOfConclusionOfTheContract As String

        <JsonProperty("contactName")>
        Public ContactName As String

        <JsonProperty("payment")>
        Public Payment As String

        <JsonProperty("endOfTheContract")>
        Public EndOfTheContract As String

        <JsonProperty("contractExtended")>
        Public ContractExtended As Boolean

    End Class
End Namespace
