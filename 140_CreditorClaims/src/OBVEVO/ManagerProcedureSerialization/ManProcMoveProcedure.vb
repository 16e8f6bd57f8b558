' Describes moving a procedure from one type to another. The current and new types are separate
' ManProcProcedureType objects, and the foundation, court meeting and finish keys repeat those of
' the general tab, so both serialize those parts identically.
Imports Newtonsoft.Json

Namespace OBVEVO.ManagerProcedureSerialization
    Public Class ManProcMoveProcedure

        <JsonProperty("currentProcedureType")>
        Public CurrentProcedureType As New ManProcProcedureType

        <JsonProperty("newProcedureType")>
        Public NewProcedureType As New ManProcProcedureType

        <JsonProperty("beginFoundation")>
        Public BeginFoundation As New ManProcBeginFoundationDoc

        <JsonProperty("assignFoundation")>
        Public ManagerAssingFoundation As New ManProcAssingFoundationDoc

        <JsonProperty("deceasedFoundation")>
        Public DeceasedFoundation As New ManProcDeceasedFoundation

        <JsonProperty("courtMeetingDate")>
        Public CourtMeetingDate As String

        <JsonProperty("courtMeetingTime")>
        Public CourtMeetingTime As String

        <JsonProperty("finishDate")>
        Public FinishDate As String

    End Class
End Namespace
