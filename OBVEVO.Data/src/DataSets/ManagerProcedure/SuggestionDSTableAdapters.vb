Namespace SuggestionDSTableAdapters

    ''' <summary>Reads and writes the suggestions of the external manager's report (Suggestion rows).</summary>
    Public Class SuggestionTableAdapter
        Inherits TableAdapterBase

        Public Sub New()
            MyBase.New("Suggestion", "SELECT S.* FROM Suggestion AS S", "id_suggestion")
        End Sub

        Public Function Fill(ByVal table As SuggestionDS.SuggestionDataTable) As Integer
            Return FillWhere(table, "ORDER BY S.suggestion_text")
        End Function

        Public Function FillById(ByVal table As SuggestionDS.SuggestionDataTable, ByVal suggestionId As Guid) As Integer
            Return FillWhere(table, "S.id_suggestion = @p0", suggestionId)
        End Function

    End Class

End Namespace
