Imports Newtonsoft.Json

Namespace OBVEVO.ManagerProcedureSerialization
    ''' <summary>
    ''' Данные отчета о формировании реестра требований кредиторов
    ''' </summary>
    Public Class RegistryReportData
        ''' <summary>
        ''' Тип процедуры
        ''' </summary>
        <JsonProperty("procedureType")>
        Public ProcedureType As String

        ''' <summary>
        ''' Текст оповещения кредитора
        ''' </summary>
        <JsonProperty("notificationCreditorsText")>
        Public NotificationCreditorsText As String
        ''' <summary>
        ''' Всего рассмотрено требований
        ''' </summary>
        <JsonProperty("totalReviewedClaim")>
        Public TotalReviewedClaim As String
        ''' <summary>
        ''' Заявлено и рассмотрено
        ''' </summary>
        <JsonProperty("declaredAndReviewed")>
        Public DeclaredAndReviewed As String
        ''' <summary>
        ''' Приято решений о включении
        ''' </summary>
        <JsonProperty("decisionsWereMadeToInclude")>
        Public DecisionsWereMadeToInclude As String
        ''' <summary>
        ''' Решение об отказе
        ''' </summary>
        <JsonProperty("decisionToRefuse")>
        Public DecisionToRefuse As String
        ''' <summary>
        ''' Количество кредиторов включенных
        ''' </summary>
        <JsonProperty("countCreditorsInclude")>
        Public CountCreditorsInclude As String
        ''' <summary>
        ''' Общая сумма
        ''' </summary>
        <JsonProperty("totalSum")>
        Public TotalSum As String

        ''' <summary>
        ''' Counts read from the database, kept apart from the editable string fields above. It is
        ''' refreshed on every GetContent call.
        ''' </summary>
        Public AutomaticCalculation As New AutoRegistryReportData()

    End Class
    ''' <summary>
    ''' Whole counts. When copied into the string fields of RegistryReportData, they are converted
    ''' to text.
    ''' </summary>
    Public Class AutoRegistryReportData
        Public DecisionsWereMadeToInclude As Int64
        Public DecisionToRefuse As Int64
    End Class
End Namespace
