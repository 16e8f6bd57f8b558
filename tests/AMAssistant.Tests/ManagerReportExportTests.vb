Imports OBVEVO.Data
Imports OBVEVO.Data.BO

''' <summary>
''' The procedure card's additional-info page prepares a citizen's manager's report for its preview
''' (AdditionalInfoTab.PrepareDataForPreviewNew → ManagerReportExporter.ExportPersonalReport): the report's XML and its schema
''' in a new folder under the application data's ДанныеДляОтчетовАУ.
''' </summary>
<Collection("database")>
Public Class ManagerReportExportTests
    Implements IDisposable

    Private ReadOnly _database As New SchemaDatabase()
    Private ReadOnly _manProcId As Guid = Guid.NewGuid()
    Private ReadOnly _debtor As String = "Сидоров_" & Guid.NewGuid().ToString("N")
    ' Mono's application data folder (Environment.SpecialFolder.ApplicationData), where the export writes.
    Private ReadOnly _appData As String = Path.Combine(Path.GetTempPath(), "ama-report-tests-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly _previousAppData As String = Environment.GetEnvironmentVariable("XDG_CONFIG_HOME")

    Public Sub New()
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", _appData)
        Dim deptorId = Guid.NewGuid(), managerId = Guid.NewGuid()
        SchemaDatabase.Execute("INSERT INTO Deptor (deptor_id, name, fullname, last_name, first_name, sex, deregistred, post_index, region1, city, a_address, post_index2, region2, city2, a_address2) VALUES (@p0, @p1, @p1, 'Сидоров', 'Семён', true, false, '141400', 'Московская обл.', 'г. Химки', 'ул. Ленина, д. 5', '141400', 'Московская обл.', 'г. Химки', 'ул. Ленина, д. 5')", deptorId, _debtor)
        SchemaDatabase.Execute("INSERT INTO Manager (manager_id, lastname, firstname, middlename, inn, email, c_address, default_post_address) VALUES (@p0, 'Иванов', 'Иван', 'Иванович', '771234567890', 'au@example.org', '125009, г. Москва, ул. Тверская, д. 1', 2)", managerId)
        Dim courtId = Guid.NewGuid()
        SchemaDatabase.Execute("INSERT INTO Contact (contact_id, type_id, lastname) VALUES (@p0, @p1, 'Арбитражный суд Московской области')", courtId, DBCommon.GetGuid(DBCommon.ContactType.Court))
        SchemaDatabase.Execute("INSERT INTO ManagerProcedure (manproc_id, manager_id, procedure_id, deptor_id, contact_id, verdict_def_id, beginFoundation, procedure_start, " &
                "assigned_manager_date, procedure_finish, manager_email, appeals, measure, registry_report_data, is_iomanager) VALUES (@p0, @p1, @p2, @p3, @p4, 'А41-1234/2024', 0, @p5, @p5, @p6, 'au@example.org', '[]', '[]', '', false)",
                _manProcId, managerId, DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization), deptorId, courtId, New Date(2024, 1, 1), New Date(2024, 7, 1))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _database.Dispose()
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", _previousAppData)
        If Directory.Exists(_appData) Then Directory.Delete(_appData, True)
    End Sub

    <Fact>
    Public Sub TheCitizensReportIsWrittenWithItsSchema()
        Assert.Empty(MessageBoxes.Closed(Sub() Hashing.ManagerReportExporter.ExportPersonalReport(ManagerProcedureBO.GetByManProcId(_manProcId).ManagerProcedure(0), False)))
        Dim baseFolder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "EvvoTo\AMA\ДанныеДляОтчетовАУ\")
        Dim folder = Assert.Single(Directory.GetDirectories(baseFolder, "*" & _debtor))
        Dim schema = Xml.Schema.XmlSchema.Read(New StreamReader(Path.Combine(folder, "actual-report-scheme.xsd")), Nothing)
        Dim settings As New Xml.XmlReaderSettings() With {.ValidationType = Xml.ValidationType.Schema}
        settings.Schemas.Add(schema)
        Using reader = Xml.XmlReader.Create(Path.Combine(folder, "report_ri.xml"), settings)
            While reader.Read() : End While
        End Using
    End Sub
End Class
