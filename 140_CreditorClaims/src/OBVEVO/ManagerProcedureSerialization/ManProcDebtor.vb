' Identifies a debtor by title, short title and id, as properties whose strings start as Nothing.
Imports Newtonsoft.Json

Namespace OBVEVO.ManagerProcedureSerialization
    Public Class ManProcDebtor
        <JsonProperty("title")>
        Public Property Title As String

        <JsonProperty("shortTitle")>
        Public Property ShortTitle As String

        <JsonProperty("debtorId")>
        Public Property DebtorId As Guid

    End Class
End Namespace
