Imports GARTARO.Domain
Imports Newtonsoft.Json

Namespace BO

    ''' <summary>The history a new task starts with (Appointment.Histories, a JSON list of TaskHistoryItem).</summary>
    Public NotInheritable Class TaskHistoryHelper

        Private Sub New()
        End Sub

        ''' <summary>One entry: the task was created now by the user (his full name, else his login).</summary>
        Public Shared Function CreateHistoryItem(ByVal user As User) As String
            Dim userName As String = If(String.IsNullOrEmpty(user.FullName), user.Login, user.FullName)
            Return JsonConvert.SerializeObject(New List(Of TaskHistoryItem) From {
                New TaskHistoryItem() With {.TaskDate = Date.Now, .Descr = TaskHistoryDescriptions.TASK_CREATED, .UserName = userName}})
        End Function

    End Class

End Namespace
