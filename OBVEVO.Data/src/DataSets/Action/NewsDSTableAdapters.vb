Namespace NewsDSTableAdapters

    ''' <summary>Reads the news the program received (News rows).</summary>
    Public Class NewsTableAdapter
        Inherits TableAdapterBase

        Public Sub New()
            MyBase.New("News", "SELECT N.* FROM News AS N", "news_id")
        End Sub

        Public Function FillById(ByVal table As NewsDS.NewsDataTable, ByVal newsId As Guid) As Integer
            Return FillWhere(table, "N.news_id = @p0", newsId)
        End Function

        Public Function CountVoting() As Integer
            Return Convert.ToInt32(Scalar("SELECT COUNT(*) FROM News WHERE is_voting = @p0", True))
        End Function

    End Class

End Namespace
