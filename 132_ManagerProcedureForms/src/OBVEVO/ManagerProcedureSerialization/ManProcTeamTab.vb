Imports Newtonsoft.Json

Namespace OBVEVO.ManagerProcedureSerialization
    ''' <summary>
    ''' Данные вкладки Эффективное сопровождение процедуры
    ''' </summary>
    Public Class ManProcTeamTab
        ''' <summary>
        ''' Признак юридического лица
        ''' </summary>
        <JsonProperty("isEnterprise")>
        Public IsEnterprise As Boolean
        ''' <summary>
        ''' Типы процедур банкротства
        ''' </summary>
        <JsonProperty("procedureType")>
        Public ProcedureType As New ManProcProcedureType
        ''' <summary>
        ''' Состав группы специалистов
        ''' </summary>
        <JsonProperty("team")>
        Public Team As New List(Of ManProcTeamItem)
    End Class
End Namespace
