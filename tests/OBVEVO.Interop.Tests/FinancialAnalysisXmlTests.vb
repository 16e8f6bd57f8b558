Imports OBVEVO.Data
Imports OBVEVO.Interop.FA

''' <summary>
''' The 1C balance export (Файл/Документ/Баланс, ПрибУб) loaded into a procedure's financial
''' analysis through XmlLoader1С, as the analysis form does: TryToLoad, then MergeDataSets.
''' </summary>
Public Class FinancialAnalysisXmlTests
    Implements IDisposable

    Private ReadOnly _file As String = Path.Combine(Path.GetTempPath(), "fa-1c-" & Guid.NewGuid().ToString("N") & ".xml")

    Private Shared Function NewPeriod(ds As FInanalizDataNbDS, faId As Guid, day As Date) As FInanalizDataNbDS.FinanalizDataNbRow
        Dim row = ds.FinanalizDataNb.NewFinanalizDataNbRow()
        For Each column As DataColumn In ds.FinanalizDataNb.Columns
            If column.DataType Is GetType(Double) Then row(column) = 0.0
        Next
        row.data_id = Guid.NewGuid()
        row.finanaliz_id = faId
        row.date_pick = day
        ds.FinanalizDataNb.AddFinanalizDataNbRow(row)
        Return row
    End Function

    <Fact>
    Public Sub BalanceLinesLoadIntoThePeriodsAndTotalsAreRebuilt()
        ' ОКЕИ 385: the form is in millions; the analysis keeps thousands (divisor 1000).
        File.WriteAllText(_file,
            "<?xml version=""1.0"" encoding=""utf-8""?>" &
            "<Файл><Документ ОтчетГод=""2020"" ОКЕИ=""385""><Баланс><Актив>" &
            "<ВнеОбА СумОтч=""999""><НематАкт СумОтч=""1"" СумПрдщ=""4"" /><ОснСр СумОтч=""2"" /></ВнеОбА>" &
            "<ОбА><Запасы СумОтч=""5"" /><ФинВлож СумОтч=""3"" /></ОбА>" &
            "</Актив></Баланс><ПрибУб><Выруч СумОтч=""10"" /><СебестПрод СумОтч=""6"" /></ПрибУб></Документ></Файл>")
        Dim faId = Guid.NewGuid()
        Dim source As New FInanalizDataNbDS()
        Dim current = NewPeriod(source, faId, New Date(2020, 12, 31))
        Dim previous = NewPeriod(source, faId, New Date(2019, 12, 31))
        source.AcceptChanges()

        Dim loader As New XmlLoader1С(source, faId, _file)
        Assert.True(loader.TryToLoad(1000, New ArrayList From {New Date(2020, 12, 31), New Date(2019, 12, 31)}))
        Assert.Equal(0.0, current.b1110)
        loader.MergeDataSets()

        Assert.Equal(2, source.FinanalizDataNb.Count)
        Assert.Equal(1000.0, current.b1110)
        Assert.Equal(2000.0, current.b1150)
        ' The total line of the file gives way to the sum of its parts.
        Assert.Equal(3000.0, current.b1100)
        Assert.Equal(5000.0, current.b1210)
        ' ФинВлож under ОбА is the short-term line 1240, not the long-term 1170.
        Assert.Equal(3000.0, current.b1240)
        Assert.Equal(0.0, current.b1170)
        Assert.Equal(8000.0, current.b1200)
        Assert.Equal(11000.0, current.b1600)
        Assert.Equal(4000.0, current.b2100)
        Assert.Equal(4000.0, previous.b1110)
        Assert.Equal(0.0, previous.b1150)
    End Sub

    <Fact>
    Public Sub AFileThatIsNotA1CExportIsNotLoaded()
        File.WriteAllText(_file, "<?xml version=""1.0"" encoding=""utf-8""?><Отчет><Документ ОтчетГод=""2020"" /></Отчет>")
        Dim source As New FInanalizDataNbDS()
        Dim row = NewPeriod(source, Guid.NewGuid(), New Date(2020, 12, 31))
        Dim loader As New XmlLoader1С(source, row.finanaliz_id, _file)
        Assert.False(loader.TryToLoad(1000, New ArrayList From {New Date(2020, 12, 31)}))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If File.Exists(_file) Then File.Delete(_file)
    End Sub
End Class
