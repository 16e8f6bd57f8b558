' Json.NET data classes for procedure data sent as JSON; the JsonProperty attributes fix the
' camelCase keys, so renaming a field keeps its JSON name.
Imports Newtonsoft.Json

Namespace OBVEVO.ManagerProcedureSerialization
    ''' <summary>
    ''' Procedure type and team list start as new objects, so they are never null on a fresh
    ''' instance.
    ''' </summary>
    Public Class ManProcTeamTab

        <JsonProperty("isEnterprise")>
        Public IsEnterprise As Boolean

        <JsonProperty("procedureType")>
        Public ProcedureType As New ManProcProcedureType

        <JsonProperty("team")>
        Public Team As New List(Of ManProcTeamItem)()

    End Class

    ''' <summary>
    ''' Report model that RegistryReportForm.GetContent fills and serialises. Every value is a
    ''' string, so counts and sums travel as text, and a key absent from the input leaves its field
    ''' Nothing.
    ''' </summary>
    Public Class RegistryReportData
        ''' <summary>Процедура, для которой формируется РТК</summary>
        <JsonProperty("procedureType")>
        Public ProcedureType As String

        <JsonProperty("notificationCreditorsText")>
        Public NotificationCreditorsText As String
        ''' <summary>Суммарно рассмотрено</summary>
        <JsonProperty("totalReviewedClaim")>
        Public TotalReviewedClaim As String
        <JsonProperty("declaredAndReviewed")>
        Public DeclaredAndReviewed As String
        ''' <summary>Включено в РТК</summary>
        <JsonProperty("decisionsWereMadeToInclude")>
        Public DecisionsWereMadeToInclude As String
        <JsonProperty("decisionToRefuse")>
        Public DecisionToRefuse As String
        <JsonProperty("countCreditorsInclude")>
        Public CountCreditorsInclude As String

        <JsonProperty("totalSum")>
        Public TotalSum As String

    End Class
End Namespace
