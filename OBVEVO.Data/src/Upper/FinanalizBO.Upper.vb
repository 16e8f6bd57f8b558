Namespace BO.FA

    ''' <summary>The financial analyses of the procedures (Finanaliz rows).</summary>
    Partial Public NotInheritable Class FinanalizBO

        Public Shared Function GetAll() As FinanalizDS
            Dim result As New FinanalizDS()
            Dim adapter As New UpperTableAdapter("Finanaliz", "SELECT F.* FROM Finanaliz AS F", "finanaliz_id")
            adapter.Fill(result.Finanaliz, "ORDER BY F.date_created")
            Return result
        End Function

    End Class

    ''' <summary>The balance data of the analyses in the lines of the forms since 2011 (FinanalizDataNb rows).</summary>
    Partial Public NotInheritable Class FinanalizDataBO

        ''' <summary>A new balance row of the data set (not yet added) with a new id.</summary>
        Public Shared Function NewFinanalizRow(ByVal ds As FInanalizDataNbDS) As FInanalizDataNbDS.FinanalizDataNbRow
            Dim row As FInanalizDataNbDS.FinanalizDataNbRow = ds.FinanalizDataNb.NewFinanalizDataNbRow()
            row.data_id = Guid.NewGuid()
            Return row
        End Function

        ''' <summary>Inserts the added balance rows.</summary>
        Public Shared Sub Create(ByVal ds As FInanalizDataNbDS)
            Dim adapter As New UpperTableAdapter("FinanalizDataNb", "SELECT FD.* FROM FinanalizDataNb AS FD", "data_id")
            adapter.Update(ds.FinanalizDataNb)
        End Sub

    End Class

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
