' Names a procedure manager by title and contact id, plus an isIOManager flag that defaults to
' False.
Imports Newtonsoft.Json

Namespace OBVEVO.ManagerProcedureSerialization
    Public Class ManProcManager

        <JsonProperty("title")>
        Public Title As String

        <JsonProperty("contactId")>
        Public ContactId As Guid

        <JsonProperty("isIOManager")>
        Public IsIOManager As Boolean

    End Class
End Namespace
