Namespace BO

    ''' <summary>The objects under construction of builder debtors (Building rows).</summary>
    Partial Public NotInheritable Class BuildingBO

        Private Shared Function Adapter() As UpperTableAdapter
            Return New UpperTableAdapter("Building", "SELECT B.* FROM Building AS B", "building_id")
        End Function

        Public Shared Function GetAll() As BuildingDS
            Dim result As New BuildingDS()
            Adapter().Fill(result.Building, "ORDER BY B.name")
            Return result
        End Function

        Public Shared Sub Update(ByVal ds As BuildingDS)
            Adapter().Update(ds.Building)
        End Sub

    End Class

End Namespace
