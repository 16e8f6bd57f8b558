Namespace AnalyticsQueryDSTableAdapters

    ''' <summary>Reads and writes the user's requests to the analytics service (AnalyticsQuery rows).</summary>
    Public Class AnalyticsQueryTableAdapter
        Inherits TableAdapterBase

        Public Sub New()
            MyBase.New("AnalyticsQuery", "SELECT Q.* FROM AnalyticsQuery AS Q", "analytics_query_id")
        End Sub

        Public Function FillById(ByVal table As AnalyticsQueryDS.AnalyticsQueryDataTable, ByVal queryId As Guid) As Integer
            Return FillWhere(table, "Q.analytics_query_id = @p0", queryId)
        End Function

        ''' <summary>The requests of a user, or those of a user about a company (by the column given: inn or ogrn).</summary>
        Public Function FillByEmail(ByVal table As AnalyticsQueryDS.AnalyticsQueryDataTable, ByVal email As String, Optional ByVal column As String = Nothing, Optional ByVal value As String = Nothing) As Integer
            If column Is Nothing Then Return FillWhere(table, "Q.user_email = @p0 ORDER BY Q.date_start DESC", email)
            Return FillWhere(table, "Q.user_email = @p0 AND Q." & column & " = @p1 ORDER BY Q.date_start DESC", email, value)
        End Function

    End Class

End Namespace
