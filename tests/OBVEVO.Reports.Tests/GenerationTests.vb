Imports System.IO
Imports System.Text
Imports DocumentFormat.OpenXml.Packaging
Imports Npgsql
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Reports
Imports W = DocumentFormat.OpenXml.Wordprocessing

''' <summary>
''' A case in a database made from Schema/ama-pg.sql (server from AMA_TEST_PGHOST/PORT/USER/PASSWORD,
''' defaults localhost/5432/postgres/postgres), opened through the program's settings file, and a
''' document template of that case.
''' </summary>
Public Class GenerationTests
    Implements IDisposable

    Private ReadOnly _host As String = Env("AMA_TEST_PGHOST", "localhost")
    Private ReadOnly _port As String = Env("AMA_TEST_PGPORT", "5432")
    Private ReadOnly _user As String = Env("AMA_TEST_PGUSER", "postgres")
    Private ReadOnly _password As String = Env("AMA_TEST_PGPASSWORD", "postgres")
    Private ReadOnly _appData As String = Path.Combine(Path.GetTempPath(), "ama-reports-tests-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly _database As String = "ama_test_" & Guid.NewGuid().ToString("N")

    Private ReadOnly _manProcId As Guid = Guid.NewGuid()
    Private ReadOnly _managerId As Guid = Guid.NewGuid()
    Private ReadOnly _procedureId As Guid = Guid.NewGuid()
    Private ReadOnly _deptorId As Guid = Guid.NewGuid()
    Private ReadOnly _documentId As Guid = Util.ConvertLongToGuid(900001)

    Private Shared Function Env(name As String, defaultValue As String) As String
        Dim value = Environment.GetEnvironmentVariable(name)
        Return If(String.IsNullOrEmpty(value), defaultValue, value)
    End Function

    Private Function ConnectionString(database As String) As String
        Return New NpgsqlConnectionStringBuilder() With {.Host = _host, .Port = Integer.Parse(_port), .Username = _user, .Password = _password, .Database = database, .Pooling = False}.ToString()
    End Function

    Private Sub Execute(database As String, sql As String, ParamArray values As Object())
        Using connection As New NpgsqlConnection(ConnectionString(database))
            connection.Open()
            Using command As New NpgsqlCommand(sql, connection)
                For i As Integer = 0 To values.Length - 1
                    command.Parameters.AddWithValue("p" & i, values(i))
                Next
                command.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' The case: a debtor in a procedure, and the template "Справка" (an XSLT file of the program)
    ''' with the debtor's name and the current year as its parameters.
    ''' </summary>
    Public Sub New()
        Execute("postgres", "CREATE DATABASE " & _database)
        Execute(_database, File.ReadAllText(Path.Combine(AppContext.BaseDirectory, "Schema", "ama-pg.sql")))
        Execute(_database, "INSERT INTO Deptor (deptor_id, name) VALUES (@p0, @p1)", _deptorId, "ООО ""Ромашка""")
        Execute(_database, "INSERT INTO ManagerProcedure (manproc_id, manager_id, procedure_id, deptor_id) VALUES (@p0, @p1, @p2, @p3)", _manProcId, _managerId, _procedureId, _deptorId)
        Execute(_database, "INSERT INTO Document (document_id, name, template, extend, type, custom, onblank) VALUES (@p0, @p1, @p2, @p3, 1, false, false)", _documentId, "Справка", "spravka.xslt", "html")
        Execute(_database, "INSERT INTO Params (name, type, datasource, dataname, param_id, visible) VALUES ('Должник', 1, 'deptor', 'name', @p0, true)", Util.ConvertLongToGuid(28))
        Execute(_database, "INSERT INTO Params (name, type, datasource, dataname, param_id, visible) VALUES ('Год', 1, 'system', 'DATETIME.NOW.YEAR', @p0, true)", Util.ConvertLongToGuid(900002))
        Execute(_database, "INSERT INTO DocumentParams (document_id, param_id) VALUES (@p0, @p1), (@p0, @p2)", _documentId, Util.ConvertLongToGuid(28), Util.ConvertLongToGuid(900002))

        Dim templates = Path.Combine(AppContext.BaseDirectory, "xslt")
        Directory.CreateDirectory(templates)
        File.WriteAllText(Path.Combine(templates, "spravka.xslt"),
            "<xsl:stylesheet version=""1.0"" xmlns:xsl=""http://www.w3.org/1999/XSL/Transform"">" &
            "<xsl:template match=""/parameters""><html><body><p>Справка о должнике <xsl:value-of select=""deptor_dot_name""/> за <xsl:value-of select=""system_dot_DATETIME_dot_NOW_dot_YEAR""/> год</p></body></html></xsl:template>" &
            "</xsl:stylesheet>", Encoding.UTF8)

        Dim folder = Path.Combine(_appData, "EvvoTo", "AMA")
        Directory.CreateDirectory(folder)
        File.WriteAllText(Path.Combine(folder, "settings.config"),
            "<?xml version=""1.0"" encoding=""utf-8""?><settings>" &
            "<DBTYPE>PG</DBTYPE><DBSERVER>" & _host & "</DBSERVER><DBPORT>" & _port & "</DBPORT>" &
            "<DBNAME>" & _database & "</DBNAME><DBUSER>" & _user & "</DBUSER>" &
            "<DBPASSWORD>" & _password & "</DBPASSWORD><SSL>False</SSL></settings>")
        Environment.SetEnvironmentVariable("APPDATA", _appData)
        Settings.Instance.Reload()
        DB.CloseDatabaseConnection()
        Assert.True(DB.OpenDatabaseConnectionBySettingsConfig(False))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        DB.CloseDatabaseConnection()
        Execute("postgres", "DROP DATABASE IF EXISTS " & _database & " WITH (FORCE)")
        If Directory.Exists(_appData) Then Directory.Delete(_appData, True)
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
        Execute(_database, "INSERT INTO Assembly (assembly_id, manproc_id, type, assembly_date, json) VALUES (@p0, @p1, 0, @p2, @p3)", meetingId, _manProcId, New Date(2024, 3, 1), json)
        Execute(_database, "UPDATE ManagerProcedure SET assembly_id = @p0, assembly_date = @p1 WHERE manproc_id = @p2", meetingId, New Date(2024, 3, 1), _manProcId)

        Dim report = OMGenerator.CreateActionReportXml(_manProcId, Guid.Empty, Guid.Empty)

        Dim agenda = report.SelectSingleNode("/parameters/preconstructed_dot_agenda_items[@name='preconstructed.agenda_items']").InnerText
        Assert.Contains("1. Отчет конкурсного управляющего", agenda)
        Assert.Contains("Решение: Принять к сведению", agenda)
    End Sub

    <Fact>
    Public Sub GenerationBOStoresAWordDocumentMadeThroughWord()
        Dim letterId = Util.ConvertLongToGuid(900003)
        Execute(_database, "INSERT INTO Document (document_id, name, template, extend, type, custom, onblank) VALUES (@p0, @p1, @p2, @p3, 1, false, false)", letterId, "Письмо", "pismo.doc", "word")
        Dim templates = Path.Combine(AppContext.BaseDirectory, "Templates")
        Directory.CreateDirectory(templates)
        Using package = WordprocessingDocument.Create(Path.Combine(templates, "pismo.doc"), DocumentFormat.OpenXml.WordprocessingDocumentType.Document)
            package.AddMainDocumentPart().Document = New W.Document(New W.Body(New W.Paragraph(New W.Run(New W.Text("Письмо о ходе процедуры")))))
        End Using
        Dim gen As New DocumentGenerator(letterId, _manProcId, _managerId, _procedureId, _deptorId, Guid.Empty, Guid.Empty, False, False)
        gen.PrepareParameters(letterId)
        CS.ReportLib.Config.TheInstance.SilenceMode = True
        CS.ReportLib.Config.TheInstance.TmpDir = _appData

        Dim archived = BO.GenerationBO.GenerateDocument(Guid.Empty, letterId, gen, New Date(2024, 5, 1), gen.Params, False, Guid.Empty)

        Assert.True(archived.HasValue AndAlso archived.Value <> Guid.Empty)
        Dim row = Data.BO.DocumentArchiveBO.GetByID(archived.Value).DocumentArchive.Single()
        Using stored As New MemoryStream(ZippedData.Extract(row.document)), package = WordprocessingDocument.Open(stored, False)
            Assert.Equal("Письмо о ходе процедуры", package.MainDocumentPart.Document.Body.InnerText)
        End Using
    End Sub

End Class
