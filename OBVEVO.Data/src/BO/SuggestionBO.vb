Imports OBVEVO.Data.SuggestionDSTableAdapters

''' <summary>
''' The suggestions the external manager's report offers (Suggestion): those shipped with the
''' program and those the user adds (custom), which alone may be changed or deleted.
''' </summary>
Public NotInheritable Class SuggestionBO

    Private Sub New()
    End Sub

    Private Shared Function Adapter(Optional ByVal transaction As IDbTransaction = Nothing) As SuggestionTableAdapter
        Return New SuggestionTableAdapter() With {.Transaction = transaction}
    End Function

    Public Shared Function GetAll() As SuggestionDS
        Dim result As New SuggestionDS()
        Adapter().Fill(result.Suggestion)
        Return result
    End Function

    Public Shared Function GetById(ByVal suggestionId As Guid) As SuggestionDS
        Dim result As New SuggestionDS()
        Adapter().FillById(result.Suggestion, suggestionId)
        Return result
    End Function

    ''' <summary>True for a suggestion the user added.</summary>
    Public Shared Function IsCustom(ByVal suggestionId As Guid) As Boolean
        Return GetById(suggestionId).Suggestion.Any(Function(row) Not row.IscustomNull() AndAlso row.custom)
    End Function

    ''' <summary>A new suggestion row of the data set (not yet added) with a new id.</summary>
    Public Shared Function NewSuggestionRow(ByVal ds As SuggestionDS) As SuggestionDS.SuggestionRow
        Dim row As SuggestionDS.SuggestionRow = ds.Suggestion.NewSuggestionRow()
        row.id_suggestion = Guid.NewGuid()
        Return row
    End Function

    ''' <summary>Saves the new suggestions of the data set.</summary>
    Public Shared Sub Create(ByVal ds As SuggestionDS, Optional ByVal transaction As IDbTransaction = Nothing)
        Adapter(transaction).Update(ds.Suggestion)
    End Sub

    Public Shared Sub Update(ByVal ds As SuggestionDS, Optional ByVal transaction As IDbTransaction = Nothing)
        Adapter(transaction).Update(ds.Suggestion)
    End Sub

    Public Shared Sub Delete(ByVal suggestionId As Guid, Optional ByVal transaction As IDbTransaction = Nothing)
        Dim ds As New SuggestionDS()
        Adapter(transaction).FillById(ds.Suggestion, suggestionId)
        For Each row As SuggestionDS.SuggestionRow In ds.Suggestion.ToList()
            row.Delete()
        Next
        Adapter(transaction).Update(ds.Suggestion)
    End Sub

End Class
