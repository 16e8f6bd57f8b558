Imports GARTARO.Domain
Imports OBVEVO.Data.LogsDSTableAdapters

Namespace BO

    ''' <summary>The journal of the users' actions (Logs) as the journal form and the report read it.</summary>
    Public NotInheritable Class LogsBO

        Private Sub New()
        End Sub

        Public Shared Function GetAllWithInfo() As LogsDS
            Dim result As New LogsDS()
            Call New LogsTableAdapter().Fill(result.Logs)
            Return result
        End Function

        ''' <summary>The page (the first is 1) of pageSize entries the filter finds.</summary>
        Public Shared Function GetLogsByPage(ByVal page As Integer, ByVal pageSize As Integer, ByVal filter As UserActionLogFilter) As LogsDS
            Dim result As New LogsDS()
            Call New LogsTableAdapter().FillPage(result.Logs, page, pageSize, filter)
            Return result
        End Function

        Public Shared Function GetLogRowsCount(ByVal filter As UserActionLogFilter) As Integer
            Return New LogsTableAdapter().Count(filter)
        End Function

    End Class

End Namespace
