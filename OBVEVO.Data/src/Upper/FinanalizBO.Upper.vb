Namespace BO.FA

    ''' <summary>The balance data of the analyses in the lines of the forms before 2011 (FinanalizData rows).</summary>
    Partial Public NotInheritable Class FinanalizDataBOold

        ''' <summary>The balances of one analysis, by date.</summary>
        Public Shared Function GetList(ByVal finanalizId As Guid) As FinanalizDataDS
            Dim result As New FinanalizDataDS()
            Dim adapter As New UpperTableAdapter("FinanalizData", "SELECT FD.* FROM FinanalizData AS FD", "data_id")
            adapter.Fill(result.FinanalizData, "FD.finanaliz_id = @p0 ORDER BY FD.date_pick", finanalizId)
            Return result
        End Function

    End Class

End Namespace
