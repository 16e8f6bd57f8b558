Imports OBVEVO.Data.AnalyticsQueryDSTableAdapters

''' <summary>The user's requests to the analytics service about companies (AnalyticsQuery) and where their answers are kept.</summary>
Public Class AnalyticsQueryBO

    Private Shared Function Fill(ByVal fillTable As Func(Of AnalyticsQueryTableAdapter, AnalyticsQueryDS.AnalyticsQueryDataTable, Integer), Optional ByVal connection As IDbConnection = Nothing) As AnalyticsQueryDS
        Dim result As New AnalyticsQueryDS()
        fillTable(New AnalyticsQueryTableAdapter() With {.Connection = connection}, result.AnalyticsQuery)
        Return result
    End Function

    Public Shared Function GetById(ByVal queryId As Guid) As AnalyticsQueryDS
        Return Fill(Function(a, t) a.FillById(t, queryId))
    End Function

    Public Shared Function GetByEmail(ByVal email As String, Optional ByVal connection As IDbConnection = Nothing) As AnalyticsQueryDS
        Return Fill(Function(a, t) a.FillByEmail(t, email), connection)
    End Function

    Public Shared Function GetByINNAndEmail(ByVal inn As String, ByVal email As String) As AnalyticsQueryDS
        Return Fill(Function(a, t) a.FillByEmail(t, email, "inn", inn))
    End Function

    Public Shared Function GetByOGRNAndEmail(ByVal ogrn As String, ByVal email As String) As AnalyticsQueryDS
        Return Fill(Function(a, t) a.FillByEmail(t, email, "ogrn", ogrn))
    End Function

    Public Shared Sub Update(ByVal ds As AnalyticsQueryDS, Optional ByVal transaction As IDbTransaction = Nothing)
        Dim adapter As New AnalyticsQueryTableAdapter() With {.Transaction = transaction}
        adapter.Update(ds.AnalyticsQuery)
    End Sub

End Class
