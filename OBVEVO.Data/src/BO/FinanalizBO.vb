Imports OBVEVO.Data.FinanalizDSTableAdapters

Namespace BO.FA

    ''' <summary>
    ''' The financial analyses of the procedures (Finanaliz): each has balance data on the dates
    ''' of its periods (FinanalizDataBO); one analysis of a procedure is the active one.
    ''' </summary>
    Public NotInheritable Class FinanalizBO

        Private Sub New()
        End Sub

        Private Shared Function Read(ByVal condition As String, ByVal ParamArray values As Object()) As FinanalizDS
            Dim result As New FinanalizDS()
            Call New FinanalizTableAdapter().FillWhere2(result.Finanaliz, condition, values)
            Return result
        End Function

        Public Shared Function GetAll() As FinanalizDS
            Return Read(Nothing)
        End Function

        Public Shared Function GetById(ByVal finanalizId As Guid) As FinanalizDS
            Return Read("F.finanaliz_id = @p0", finanalizId)
        End Function

        ''' <summary>The analyses of a procedure, in the order they were made.</summary>
        Public Shared Function GetList(ByVal manProcId As Guid) As FinanalizDS
            Return Read("F.manproc_id = @p0", manProcId)
        End Function

        ''' <summary>How many analyses the procedure of an analysis (or the procedure itself) has.</summary>
        Public Shared Function GetCount(ByVal finanalizOrProcedureId As Guid) As Long
            Return Convert.ToInt64(New BO.BOQuery().Value("SELECT COUNT(*) FROM Finanaliz WHERE manproc_id = @p0 OR manproc_id = (SELECT F.manproc_id FROM Finanaliz AS F WHERE F.finanaliz_id = @p0)", finanalizOrProcedureId))
        End Function

        ''' <summary>A new analysis row of the data set (not yet added): new id, made now, not active.</summary>
        Public Shared Function NewFinanalizRow(ByVal ds As FinanalizDS) As FinanalizDS.FinanalizRow
            Dim row As FinanalizDS.FinanalizRow = ds.Finanaliz.NewFinanalizRow()
            row.finanaliz_id = Guid.NewGuid()
            row.date_created = Date.Now
            row.active = False
            Return row
        End Function

        ''' <summary>
        ''' Saves a new analysis with an empty balance on each date of its periods (the period starts
        ''' and the finish); with copyLast the balance of its procedure's latest data instead.
        ''' </summary>
        Public Shared Function Create(ByVal ds As FinanalizDS, ByVal periodDates As IList, ByVal copyLast As Boolean) As Guid
            Dim id As Guid = SaveNew(New FinanalizTableAdapter(), ds.Finanaliz, "finanaliz_id")
            Dim source As FInanalizDataNbDS.FinanalizDataNbRow = Nothing
            If copyLast AndAlso ds.Finanaliz.Count > 0 AndAlso Not ds.Finanaliz(0).Ismanproc_idNull() Then source = FinanalizDataBO.GetLast(ds.Finanaliz(0).manproc_id).FinanalizDataNb.FirstOrDefault()
            Dim data As New FInanalizDataNbDS()
            For Each day As Date In periodDates.Cast(Of Object)().Select(Function(d) CDate(d)).Distinct()
                Dim row As FInanalizDataNbDS.FinanalizDataNbRow = FinanalizDataBO.NewFinanalizRow(data)
                If source IsNot Nothing Then row.ItemArray = source.ItemArray
                row.data_id = Guid.NewGuid()
                row.finanaliz_id = id
                row.date_pick = day
                data.FinanalizDataNb.AddFinanalizDataNbRow(row)
            Next
            FinanalizDataBO.Create(data)
            Return id
        End Function

        Public Shared Sub Update(ByVal ds As FinanalizDS)
            Call New FinanalizTableAdapter().Update(ds.Finanaliz)
        End Sub

        Public Shared Sub UpdateAll(ByVal ds As FinanalizDS, Optional ByVal transaction As IDbTransaction = Nothing)
            Call New FinanalizTableAdapter() With {.Transaction = transaction}.Update(ds.Finanaliz)
        End Sub

        ''' <summary>Sets the active mark of all analyses of a procedure (clears it before another one is made active).</summary>
        Public Shared Sub UpdateActiveClear(ByVal manProcId As Guid, ByVal active As Boolean)
            Call New BO.BOQuery().Run("UPDATE Finanaliz SET active = @p0 WHERE manproc_id = @p1", active, manProcId)
        End Sub

        ''' <summary>Moves the analyses of a procedure to the procedure that follows it.</summary>
        Public Shared Sub MoveAll(ByVal fromManProcId As Guid, ByVal toManProcId As Guid)
            Call New BO.BOQuery().Run("UPDATE Finanaliz SET manproc_id = @p0 WHERE manproc_id = @p1", toManProcId, fromManProcId)
        End Sub

        ''' <summary>Copies an analysis with its balance data under a new name and author (not active); returns the copy's id.</summary>
        Public Shared Function Clone(ByVal finanalizId As Guid, ByVal name As String, ByVal authorId As Guid) As Guid
            Dim source As FinanalizDS = GetById(finanalizId)
            If source.Finanaliz.Count = 0 Then Return Guid.Empty
            Dim copy As New FinanalizDS()
            Dim row As FinanalizDS.FinanalizRow = copy.Finanaliz.NewFinanalizRow()
            row.ItemArray = source.Finanaliz(0).ItemArray
            row.finanaliz_id = Guid.NewGuid()
            row.name = name
            row.author = authorId
            row.active = False
            row.date_created = Date.Now
            copy.Finanaliz.AddFinanalizRow(row)
            Dim id As Guid = SaveNew(New FinanalizTableAdapter(), copy.Finanaliz, "finanaliz_id")
            Dim data As New FInanalizDataNbDS()
            For Each line As FInanalizDataNbDS.FinanalizDataNbRow In FinanalizDataBO.GetList(finanalizId).FinanalizDataNb
                Dim lineCopy As FInanalizDataNbDS.FinanalizDataNbRow = data.FinanalizDataNb.NewFinanalizDataNbRow()
                lineCopy.ItemArray = line.ItemArray
                lineCopy.data_id = Guid.NewGuid()
                lineCopy.finanaliz_id = id
                data.FinanalizDataNb.AddFinanalizDataNbRow(lineCopy)
            Next
            FinanalizDataBO.Create(data)
            Return id
        End Function

        ''' <summary>Deletes an analysis with its balance data.</summary>
        Public Shared Sub Delete(ByVal finanalizId As Guid)
            Dim query As New BO.BOQuery()
            query.Run("DELETE FROM FinanalizDataNb WHERE finanaliz_id = @p0", finanalizId)
            query.Run("DELETE FROM Finanaliz WHERE finanaliz_id = @p0", finanalizId)
        End Sub

    End Class

End Namespace
