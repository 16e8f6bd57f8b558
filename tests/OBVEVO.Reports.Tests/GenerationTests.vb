Imports System.IO
Imports System.Text
Imports DocumentFormat.OpenXml.Packaging
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Reports
Imports W = DocumentFormat.OpenXml.Wordprocessing

''' <summary>
''' A case in a database made from the schema and a document template of that case.
''' </summary>
Public Class GenerationTests
    Implements IDisposable

    Private ReadOnly _database As New SchemaDatabase()

    Private ReadOnly _manProcId As Guid = Guid.NewGuid()
    Private ReadOnly _managerId As Guid = Guid.NewGuid()
    Private ReadOnly _procedureId As Guid = Guid.NewGuid()
    Private ReadOnly _deptorId As Guid = Guid.NewGuid()
    Private ReadOnly _documentId As Guid = Util.ConvertLongToGuid(900001)

    ''' <summary>
    ''' The case: a debtor in a procedure, and the template "Справка" (an XSLT file of the program)
    ''' with the debtor's name and the current year as its parameters.
    ''' </summary>
    Public Sub New()
        SchemaDatabase.Execute("INSERT INTO Deptor (deptor_id, name) VALUES (@p0, @p1)", _deptorId, "ООО ""Ромашка""")
        SchemaDatabase.Execute("INSERT INTO ManagerProcedure (manproc_id, manager_id, procedure_id, deptor_id) VALUES (@p0, @p1, @p2, @p3)", _manProcId, _managerId, _procedureId, _deptorId)
        SchemaDatabase.Execute("INSERT INTO Document (document_id, name, template, extend, type, custom, onblank) VALUES (@p0, @p1, @p2, @p3, 1, false, false)", _documentId, "Справка", "spravka.xslt", "html")
        SchemaDatabase.Execute("INSERT INTO Params (name, type, datasource, dataname, param_id, visible) VALUES ('Должник', 1, 'deptor', 'name', @p0, true)", Util.ConvertLongToGuid(28))
        SchemaDatabase.Execute("INSERT INTO Params (name, type, datasource, dataname, param_id, visible) VALUES ('Год', 1, 'system', 'DATETIME.NOW.YEAR', @p0, true)", Util.ConvertLongToGuid(900002))
        SchemaDatabase.Execute("INSERT INTO DocumentParams (document_id, param_id) VALUES (@p0, @p1), (@p0, @p2)", _documentId, Util.ConvertLongToGuid(28), Util.ConvertLongToGuid(900002))

        Dim templates = Path.Combine(AppContext.BaseDirectory, "xslt")
        Directory.CreateDirectory(templates)
        File.WriteAllText(Path.Combine(templates, "spravka.xslt"),
            "<xsl:stylesheet version=""1.0"" xmlns:xsl=""http://www.w3.org/1999/XSL/Transform"">" &
            "<xsl:template match=""/parameters""><html><body><p>Справка о должнике <xsl:value-of select=""deptor_dot_name""/> за <xsl:value-of select=""system_dot_DATETIME_dot_NOW_dot_YEAR""/> год</p></body></html></xsl:template>" &
            "</xsl:stylesheet>", Encoding.UTF8)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _database.Dispose()
    End Sub

    Private Function NewGenerator() As DocumentGenerator
        Return New DocumentGenerator(_documentId, _manProcId, _managerId, _procedureId, _deptorId, Guid.Empty, Guid.Empty, False, False)
    End Function

    <Fact>
    Public Sub GeneratorFillsTheTemplateFromTheCaseAndReportsItsProgress()
        Dim gen = NewGenerator()
        Dim steps As Integer = 0
        Dim announced As Integer = -1
        Dim finished As Boolean = False
        AddHandler gen.DocumentGeneratorInit, Sub(sender, e) announced = e.Count
        AddHandler gen.DocumentGeneratorStep, Sub(sender, e) steps += 1
        AddHandler gen.DocumentGeneratorFinish, Sub(sender, e) finished = True

        gen.PrepareParameters(_documentId)
        Dim xml As String = Nothing
        Dim html = Encoding.UTF8.GetString(gen.OutputBuffer(xml))

        Assert.Contains("Справка о должнике ООО ""Ромашка"" за " & Date.Now.Year & " год", html)
        Assert.Contains("<deptor_dot_name", xml)
        Assert.True(Directory.Exists(gen.SupportFolderName))
        Assert.Equal(2 + 3, announced)
        Assert.True(steps >= announced)
        Assert.True(finished)
    End Sub

    <Fact>
    Public Sub ContactElementTakesItsFieldsFromTheGeneratorsParameters()
        Dim gen = NewGenerator()
        gen.PrepareParameters(_documentId)
        gen.Params.AddPropsRow(_documentId, "contact", "name", "ИФНС", 1, "ИФНС России № 1", Util.ConvertLongToGuid(57), True, True)

        Dim tax As New ETax()
        tax.Eval(gen)

        Dim name = tax.GetAttributes().Cast(Of CS.ReportLib.IAttribute)().First(Function(a) a.Name = "Имя")
        Dim address = tax.GetAttributes().Cast(Of CS.ReportLib.IAttribute)().First(Function(a) a.Name = "Адрес")
        Assert.Equal("ИФНС России № 1", name.Value)
        Assert.Equal("________________", address.Value)
    End Sub

    <Fact>
    Public Sub GenerationBOStoresTheGeneratedDocumentInTheArchiveOfTheCase()
        Dim gen = NewGenerator()
        gen.PrepareParameters(_documentId)

        Dim archived = BO.GenerationBO.GenerateDocument(Guid.Empty, _documentId, gen, New Date(2024, 5, 1), gen.Params, False, Guid.Empty)

        Assert.True(archived.HasValue AndAlso archived.Value <> Guid.Empty)
        Dim row = Data.BO.DocumentArchiveBO.GetByID(archived.Value).DocumentArchive.Single()
        Assert.Equal(_manProcId, row.manproc_id)
        Assert.Equal("Справка", row.document_name)
        Assert.True(row.zipped_data)
        Assert.Contains("Справка о должнике ООО ""Ромашка""", Encoding.UTF8.GetString(ZippedData.Extract(row.document)))
    End Sub

    <Fact>
    Public Sub ActionReportCarriesTheAgendaOfTheCurrentMeeting()
        Dim meetingId = Guid.NewGuid()
        Dim json = "{""idСобрания"":""" & meetingId.ToString() & """,""статусСобрания"":{""собраниеПроведено"":true},""вопросы"":{""основныеВопросы"":[" &
            "{""названиеВопроса"":""Отчет конкурсного управляющего"",""принятоеРешение"":""Принять к сведению""}],""дополнительныеВопросы"":[],""заявки"":[]}}"
        SchemaDatabase.Execute("INSERT INTO Assembly (assembly_id, manproc_id, type, assembly_date, json) VALUES (@p0, @p1, 0, @p2, @p3)", meetingId, _manProcId, New Date(2024, 3, 1), json)
        SchemaDatabase.Execute("UPDATE ManagerProcedure SET assembly_id = @p0, assembly_date = @p1 WHERE manproc_id = @p2", meetingId, New Date(2024, 3, 1), _manProcId)

        Dim report = OMGenerator.CreateActionReportXml(_manProcId, Guid.Empty, Guid.Empty)

        Dim agenda = report.SelectSingleNode("/parameters/preconstructed_dot_agenda_items[@name='preconstructed.agenda_items']").InnerText
        Assert.Contains("1. Отчет конкурсного управляющего", agenda)
        Assert.Contains("Решение: Принять к сведению", agenda)
    End Sub

    <Fact>
    Public Sub GenerationBOStoresAWordDocumentMadeThroughWord()
        Dim letterId = Util.ConvertLongToGuid(900003)
        SchemaDatabase.Execute("INSERT INTO Document (document_id, name, template, extend, type, custom, onblank) VALUES (@p0, @p1, @p2, @p3, 1, false, false)", letterId, "Письмо", "pismo.doc", "word")
        Dim templates = Path.Combine(AppContext.BaseDirectory, "Templates")
        Directory.CreateDirectory(templates)
        Using package = WordprocessingDocument.Create(Path.Combine(templates, "pismo.doc"), DocumentFormat.OpenXml.WordprocessingDocumentType.Document)
            package.AddMainDocumentPart().Document = New W.Document(New W.Body(New W.Paragraph(New W.Run(New W.Text("Письмо о ходе процедуры")))))
        End Using
        Dim gen As New DocumentGenerator(letterId, _manProcId, _managerId, _procedureId, _deptorId, Guid.Empty, Guid.Empty, False, False)
        gen.PrepareParameters(letterId)
        CS.ReportLib.Config.TheInstance.SilenceMode = True
        CS.ReportLib.Config.TheInstance.TmpDir = _database.AppData

        Dim archived = BO.GenerationBO.GenerateDocument(Guid.Empty, letterId, gen, New Date(2024, 5, 1), gen.Params, False, Guid.Empty)

        Assert.True(archived.HasValue AndAlso archived.Value <> Guid.Empty)
        Dim row = Data.BO.DocumentArchiveBO.GetByID(archived.Value).DocumentArchive.Single()
        Using stored As New MemoryStream(ZippedData.Extract(row.document)), package = WordprocessingDocument.Open(stored, False)
            Assert.Equal("Письмо о ходе процедуры", package.MainDocumentPart.Document.Body.InnerText)
        End Using
    End Sub

End Class
