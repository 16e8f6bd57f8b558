Imports OBVEVO.Data.NewsDSTableAdapters

''' <summary>The news the program received (News), among them the votings the users take part in.</summary>
Public NotInheritable Class NewsBO

    Private Sub New()
    End Sub

    Public Shared Function GetById(ByVal newsId As Guid) As NewsDS
        Dim result As New NewsDS()
        Dim adapter As New NewsTableAdapter()
        adapter.FillById(result.News, newsId)
        Return result
    End Function

    ''' <summary>True when a voting is among the news.</summary>
    Public Shared Function ExistActiveVoting() As Boolean
        Return New NewsTableAdapter().CountVoting() > 0
    End Function

End Class
