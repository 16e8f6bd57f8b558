' Holds the publication tab: the newspaper contact, newspaper and Fedresurs message data, the
' begin foundation document and a manager email. Its properties start as String.Empty or as new
' objects, so they serialize without nulls.
Imports Newtonsoft.Json

Namespace OBVEVO.ManagerProcedureSerialization
    Public Class ManProcPublishInfoTab

        <JsonProperty("isEnterprise")>
        Public IsEnterprise As Boolean

        ''' <summary>
        ''' Unlike the general and additional tabs, procedureType here is a plain string, so the
        ''' same key carries text in this object but a nested object in those.
        ''' </summary>
        <JsonProperty("procedureType")>
        Public ProcedureType As String

        <JsonProperty("isDebug")>
        Public IsDebug As Boolean


        <JsonProperty("newsPaper")>
        Public Property NewsPaper As New ManProcContact

        <JsonProperty("newsPaperPublishDate")>
        Public Property NewsPaperPublishDate As String = String.Empty

        <JsonProperty("newsPaperNumber")>
        Public Property NewsPaperNumber As String = String.Empty

        <JsonProperty("newsPaperMessageNumber")>
        Public Property NewsPaperMessageNumber As String = String.Empty

        <JsonProperty("fedresursPublishDate")>
        Public Property FedresursPublishDate As String = String.Empty

        <JsonProperty("fedresursMessageNumber")>
        Public Property FedresursMessageNumber As String = String.Empty

        <JsonProperty("beginFoundation")>
        Public Property BeginFoundation As ManProcBeginFoundationDoc = New ManProcBeginFoundationDoc

        <JsonProperty("creditorRegistryCloseDate")>
        Public Property CreditorRegistryCloseDate As String = String.Empty

        <JsonProperty("managerEmail")>
        Public Property ManagerEmail As String = String.Empty

    End Class

End Namespace
