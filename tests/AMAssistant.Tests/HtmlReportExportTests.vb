''' <summary>
''' The Word export of the bankruptcy analysis report's diagrams (140 HtmlReportExporter.Export, as
''' PhysBankruptcyReport.GenerateReport calls it) while the program's current folder holds a folder of the same name.
''' </summary>
Public Class HtmlReportExportTests

    <Fact>
    Public Sub TheFilesFolderIsMadeInTheTempFolder()
        Dim reportName = "report-" & Guid.NewGuid().ToString("N")
        Dim localFolder = Path.Combine(Environment.CurrentDirectory, reportName & "_files")
        Dim tempFolder = Path.Combine(Path.GetTempPath(), reportName & "_files")
        Directory.CreateDirectory(localFolder)
        Try
            Dim exporter As New CreditorClaims.HtmlReportExporter()
            exporter.Export(reportName, New List(Of OBVEVO.Domain.FA.PhysBanruptcyDoc.DiagramImage)(), "<html><body>Отчёт</body></html>")
            Assert.True(File.Exists(Path.Combine(tempFolder, "filelist.xml")))
        Finally
            Directory.Delete(localFolder, True)
            If Directory.Exists(tempFolder) Then Directory.Delete(tempFolder, True)
        End Try
    End Sub

End Class
