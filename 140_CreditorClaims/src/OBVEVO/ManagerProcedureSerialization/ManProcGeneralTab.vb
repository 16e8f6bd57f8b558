' Gathers the general tab of a procedure into one Newtonsoft.Json object tree. Debtor, manager,
' procedure type, three contacts and three foundation documents are nested objects created with
' New, while dates, times and the case number are plain strings. Because each nested member is
' created eagerly, a fresh instance serializes every sub-object even if nothing has been set.
Imports Newtonsoft.Json
Imports OBVEVO.Data.DBCommon

Namespace OBVEVO.ManagerProcedureSerialization

    Public Class ManProcGeneralTab
        <JsonProperty("isEnterprise")>
        Public IsEnterprise As Boolean

        <JsonProperty("isDebug")>
        Public IsDebug As Boolean


        <JsonProperty("debtor")>
        Public Debtor As New ManProcDebtor

        <JsonProperty("manager")>
        Public Manager As New ManProcManager

        <JsonProperty("procedureType")>
        Public ProcedureType As New ManProcProcedureType

        <JsonProperty("courtCaseNumber")>
        Public CourtCaseNumber As String

        <JsonProperty("declarant")>
        Public Declarant As New ManProcContact

        <JsonProperty("declarationDate")>
        Public DeclarationDate As String

        <JsonProperty("court")>
        Public Court As New ManProcContact

        ''' <summary>
        ''' Court, judge and declarant share the ManProcContact shape, so a change there changes all
        ''' three.
        ''' </summary>
        <JsonProperty("judge")>
        Public Judge As New ManProcContact

        <JsonProperty("beginFoundation")>
        Public BeginFoundation As New ManProcBeginFoundationDoc

        ''' <summary>
        ''' The field name ManagerAssingFoundation serializes under the key assignFoundation.
        ''' </summary>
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

        <JsonProperty("continueDate")>
        Public ContinueDate As String

        ''' <summary>
        ''' Defaults to False, so an unset plan serializes as false.
        ''' </summary>
        <JsonProperty("planApproved")>
        Public PlanApproved As Boolean

        <JsonProperty("procedureStatus")>
        Public ProcedureStatus As Global.OBVEVO.Domain.ManagerProcedure.ProcedureFinishStatus

    End Class
End Namespace
