Imports DocumentFormat.OpenXml.Packaging
Imports OBVEVO.Common
Imports OBVEVO.Reports

''' <summary>
''' A new user template (DocumentTemplateForm's "create new", TemplatesFM.CreateNewTemplateFile): the empty Word document
''' beside the program copied into the file storage's Templates under the template's name.
''' </summary>
<Collection("database")>
Public Class UserTemplateTests
    Implements IDisposable

    Private ReadOnly _appData As String = Path.Combine(Path.GetTempPath(), "ama-template-tests-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly _previousAppData As String = Environment.GetEnvironmentVariable("APPDATA")

    Public Sub New()
        Dim folder = Path.Combine(_appData, "EvvoTo", "AMA")
        Directory.CreateDirectory(folder)
        File.WriteAllText(Path.Combine(folder, "settings.config"),
            "<?xml version=""1.0"" encoding=""utf-8""?><settings><DBTYPE>PG</DBTYPE><FMPATH>" & Path.Combine(_appData, "fm") & "</FMPATH></settings>")
        Environment.SetEnvironmentVariable("APPDATA", _appData)
        Settings.Instance.Reload()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Environment.SetEnvironmentVariable("APPDATA", _previousAppData)
        Settings.Instance.Reload()
        Directory.Delete(_appData, True)
    End Sub

    <Fact>
    Public Sub ANewTemplateIsTheEmptyWordDocument()
        Dim name As String = Nothing

        Assert.Empty(MessageBoxes.Closed(Sub() name = TemplatesFM.CreateNewTemplateFile("Письмо кредитору")))

        Assert.Equal("Письмо кредитору.doc", name)
        Using package = WordprocessingDocument.Open(Path.Combine(_appData, "fm", "Templates", name), False)
            Assert.Empty(package.MainDocumentPart.Document.Body.InnerText)
        End Using
    End Sub
End Class
