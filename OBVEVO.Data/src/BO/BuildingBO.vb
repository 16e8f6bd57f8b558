Imports OBVEVO.Data.BuildingDSTableAdapters

Namespace BO

    ''' <summary>
    ''' The objects under construction of a builder debtor (Building rows), numbered within the
    ''' procedure; the participants' claims and registry entries point at them by building_id.
    ''' (GetAll and Update stand in Upper/ReferenceBO.Upper.vb.)
    ''' </summary>
    Partial Public NotInheritable Class BuildingBO

        Private Sub New()
        End Sub

        Private Shared Function Find(ByVal condition As String, ByVal ParamArray values As Object()) As BuildingDS
            Dim result As New BuildingDS()
            Call New BuildingTableAdapter().FillBy(result.Building, condition, values)
            Return result
        End Function

        Public Shared Function GetById(ByVal buildingId As Guid) As BuildingDS
            Return Find("B.building_id = @p0", buildingId)
        End Function

        Public Shared Function GetByManProc(ByVal manProcId As Guid) As BuildingDS
            Return Find("B.manproc_id = @p0 ORDER BY B.number", manProcId)
        End Function

        ''' <summary>The object a creditor entry of the registry is for; Nothing when it has none.</summary>
        Public Shared Function GetByRegistry(ByVal registryId As Guid) As BuildingDS.BuildingRow
            Return Find("B.building_id IN (SELECT CR.building_id FROM CreditorRegistry AS CR WHERE CR.registry_id = @p0)", registryId).Building.FirstOrDefault()
        End Function

        ''' <summary>The number after the greatest of the procedure's objects (1 for the first).</summary>
        Public Shared Function GetNextBuildingNumber(ByVal manProcId As Guid) As Integer
            Dim value As Object = New BOQuery().Value("SELECT MAX(number) FROM Building WHERE manproc_id = @p0", manProcId)
            Return If(value Is Nothing, 0, Convert.ToInt32(value)) + 1
        End Function

        ''' <summary>Whether another object of the procedure has the number.</summary>
        Public Shared Function IsBuildingNumberExists(ByVal number As Integer, ByVal manProcId As Guid, ByVal buildingId As Guid) As Boolean
            Return Convert.ToInt64(New BOQuery().Value("SELECT COUNT(*) FROM Building WHERE manproc_id = @p0 AND number = @p1 AND building_id <> @p2", manProcId, number, buildingId)) > 0
        End Function

        ''' <summary>A new object row of the data set (not yet added) with a new id.</summary>
        Public Shared Function NewBuildingRow(ByVal ds As BuildingDS) As BuildingDS.BuildingRow
            Dim row As BuildingDS.BuildingRow = ds.Building.NewBuildingRow()
            row.building_id = Guid.NewGuid()
            Return row
        End Function

        ''' <summary>Saves the objects added to the data set; returns the id of the first of them.</summary>
        Public Shared Function Create(ByVal ds As BuildingDS, Optional ByVal transaction As IDbTransaction = Nothing) As Guid
            Dim added As BuildingDS.BuildingRow = ds.Building.FirstOrDefault(Function(r) r.RowState = DataRowState.Added)
            Dim id As Guid = If(added Is Nothing, Guid.Empty, added.building_id)
            Call New BuildingTableAdapter() With {.Transaction = transaction}.Update(ds.Building)
            Return id
        End Function

        ''' <summary>Deletes an object; its registry entries and claims lose the link to it.</summary>
        Public Shared Sub Delete(ByVal buildingId As Guid)
            BOQuery.InTransaction(Nothing, Sub(tr)
                                               Dim query As New BOQuery(tr)
                                               query.Run("UPDATE CreditorClaim SET building_id = NULL WHERE building_id = @p0", buildingId)
                                               query.Run("UPDATE CreditorRegistry SET building_id = NULL WHERE building_id = @p0", buildingId)
                                               query.Run("DELETE FROM Building WHERE building_id = @p0", buildingId)
                                           End Sub)
        End Sub

    End Class

End Namespace
