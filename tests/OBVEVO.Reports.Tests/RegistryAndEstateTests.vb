Imports System.IO
Imports System.Text
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Reports

' The tests of this assembly share the program's one connection (DB.g_Connection) and settings.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' A procedure in competitive proceedings with one creditor's claim in the first queue, an item of
''' its estate and a member of its team, in a database made from the schema.
''' </summary>
Public Class RegistryAndEstateTests
    Implements IDisposable

    Private ReadOnly _database As New SchemaDatabase()

    Private ReadOnly _manProcId As Guid = Guid.NewGuid()
    Private ReadOnly _managerId As Guid = Guid.NewGuid()
    Private ReadOnly _procedureId As Guid = DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedings)
    Private ReadOnly _deptorId As Guid = Guid.NewGuid()
    Private ReadOnly _creditorId As Guid = Guid.NewGuid()
    Private ReadOnly _claimDate As New Date(2024, 3, 1)

    Public Sub New()
        SchemaDatabase.Execute("INSERT INTO Deptor (deptor_id, name) VALUES (@p0, 'ООО ""Ромашка""')", _deptorId)
        SchemaDatabase.Execute("INSERT INTO Manager (manager_id, lastname, firstname, middlename) VALUES (@p0, 'Иванов', 'Иван', 'Иванович')", _managerId)
        SchemaDatabase.Execute("INSERT INTO ManagerProcedure (manproc_id, manager_id, procedure_id, deptor_id, procedure_start) VALUES (@p0, @p1, @p2, @p3, @p4)",
                _manProcId, _managerId, _procedureId, _deptorId, New Date(2024, 1, 1))
        SchemaDatabase.Execute("INSERT INTO Contact (contact_id, lastname, inn) VALUES (@p0, 'ПАО Банк', '7700000001')", _creditorId)
        Dim registryId = Guid.NewGuid()
        Dim claimId = Guid.NewGuid()
        SchemaDatabase.Execute("INSERT INTO CreditorRegistry (registry_id, manproc_id, contact_id, name, queue, part, creditor_no, date_in) VALUES (@p0, @p1, @p2, 'ПАО Банк', 1, 0, 1, @p3)",
                registryId, _manProcId, _creditorId, _claimDate)
        SchemaDatabase.Execute("INSERT INTO CreditorClaim (claim_id, registry_id, manproc_id, contact_id, root_id, claim_group_id, claim, claim_sum, date_in, claim_date, include, number_line) VALUES (@p0, @p1, @p2, @p3, @p0, @p0, 'Кредитный договор № 7', 125000, @p4, @p4, true, 1)",
                claimId, registryId, _manProcId, _creditorId, _claimDate)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _database.Dispose()
    End Sub

    <Fact>
    Public Sub RegistryGeneratorListsTheClaimOfTheFirstQueue()
        Dim documentId = Util.ConvertLongToGuid(206)
        SchemaDatabase.Execute("INSERT INTO Document (document_id, name, template, extend, type, custom, onblank) VALUES (@p0, 'Реестр', 'registry.xslt', 'html', 1, false, false)", documentId)
        SchemaDatabase.Execute("INSERT INTO Params (name, type, datasource, dataname, param_id, visible) VALUES ('Первая очередь', 1, 'preconstructed', 'REGISTRYNEW.FIRSTQUEUECLAIM', @p0, true)", Util.ConvertLongToGuid(900101))
        SchemaDatabase.Execute("INSERT INTO DocumentParams (document_id, param_id) VALUES (@p0, @p1)", documentId, Util.ConvertLongToGuid(900101))
        Dim templates = Path.Combine(AppContext.BaseDirectory, "xslt")
        Directory.CreateDirectory(templates)
        File.WriteAllText(Path.Combine(templates, "registry.xslt"),
            "<xsl:stylesheet version=""1.0"" xmlns:xsl=""http://www.w3.org/1999/XSL/Transform""><xsl:template match=""/parameters""><html><body><xsl:copy-of select="".""/></body></html></xsl:template></xsl:stylesheet>", Encoding.UTF8)

        Dim gen As New RegistryGenerator(LongMgrProcID.Create(_manProcId, _managerId, _procedureId, _deptorId), RegistryGenerator.CreditorRegistryFormat.New,
                                         RegistryGenerator.CreditorRegistryOption.All, {New Date(2024, 6, 1)}, Nothing, RegistryGenerator.Queue1, String.Empty,
                                         "Конкурсное производство", Date.MinValue, False)
        gen.PrepareParameters(documentId)
        Dim xml As String = Nothing
        gen.OutputBuffer(xml)

        Assert.Contains("<creditor_id>" & _creditorId.ToString() & "</creditor_id><creditor_no>1</creditor_no>", xml)
        Assert.Contains("Кредитный договор № 7", xml)
    End Sub

    <Fact>
    Public Sub FirstQueueListsEachUngroupedClaimOnItsOwnRow()
        For Each claim In {"Поставка", "Аренда"}
            Dim contactId = Guid.NewGuid()
            Dim registryId = Guid.NewGuid()
            SchemaDatabase.Execute("INSERT INTO Contact (contact_id, lastname) VALUES (@p0, @p1)", contactId, "ООО " & claim)
            SchemaDatabase.Execute("INSERT INTO CreditorRegistry (registry_id, manproc_id, contact_id, name, queue, part, creditor_no, date_in) VALUES (@p0, @p1, @p2, @p3, 1, 0, 2, @p4)",
                    registryId, _manProcId, contactId, "ООО " & claim, _claimDate)
            SchemaDatabase.Execute("INSERT INTO CreditorClaim (claim_id, registry_id, manproc_id, contact_id, root_id, claim, claim_sum, date_in, claim_date, include, number_line) VALUES (@p0, @p1, @p2, @p3, @p0, @p4, 1000, @p5, @p5, true, 1)",
                    Guid.NewGuid(), registryId, _manProcId, contactId, claim, _claimDate)
        Next

        Dim xml = RegistryGenerator.PrepareRegistryNewQueueClaim("REGISTRYNEW.FIRSTQUEUECLAIM", _managerId, _procedureId, _deptorId, New Date(2024, 6, 1))

        Assert.Equal(3, xml.Split({"<row>"}, StringSplitOptions.None).Length - 1)
        Assert.Contains("Поставка", xml)
        Assert.Contains("Аренда", xml)
    End Sub

    <Fact>
    Public Sub WordTemplateMakesTheEstateElementByItsKeyAndItListsTheItems()
        SchemaDatabase.Execute("INSERT INTO ItemList (item_id, manproc_id, group_id, name, made_year, item_exclude, item_sold) VALUES (@p0, @p1, @p2, 'Экскаватор ЭО-2621', 2012, false, false)",
                Guid.NewGuid(), _manProcId, DBCommon.GetGuid(DBCommon.SystemItemGroups.Equipment))
        ' A Word template of the examples whose element keys the document row holds (as after a scan).
        Dim documentId = Util.ConvertLongToGuid(900201)
        Dim template = Encoding.UTF8.GetBytes("estate template")
        Directory.CreateDirectory(Settings.Instance.UserTemplateExampleFolder)
        File.WriteAllBytes(Path.Combine(Settings.Instance.UserTemplateExampleFolder, "estate.docx"), template)
        SchemaDatabase.Execute("INSERT INTO Document (document_id, name, template, extend, type, custom, onblank, checksumm, elems, fields) VALUES (@p0, 'Справка', 'estate.docx', 'word', 1, false, false, @p1, @p2, @p3)",
                documentId, Util.MD5SUM(template), Util.Array2String(New ArrayList From {"ИМУЩЕСТВО"}), Util.Array2String(New ArrayList()))

        Dim gen As New DocumentGenerator(documentId, _manProcId, _managerId, _procedureId, _deptorId, Guid.Empty, Guid.Empty, False, False)
        gen.PrepareParameters(documentId)
        Dim element = gen.UserDocument.GetElements().OfType(Of EItemList)().Single()
        element.Eval(gen)

        Dim km = element.GetAttributes().Cast(Of CS.ReportLib.IAttribute)().First(Function(a) a.Name = "Список_имущества_КМ")
        Dim page = File.ReadAllText(CType(km.Value, CS.ReportLib.TempHtmlData).HtmlFilePath)
        Assert.Contains("<div>Машины и оборудование:</div>", page)
        Assert.Contains("<li>Экскаватор ЭО-2621</li>", page)
    End Sub

    <Fact>
    Public Sub PremisesRegistryShowsTheBuildingWithItsClaim()
        Dim buildingId = Guid.NewGuid()
        SchemaDatabase.Execute("INSERT INTO Building (building_id, manproc_id, name, number, address, fulladdress) VALUES (@p0, @p1, 'Дом 1', 3, 'ул. Садовая, 5', 'г. Тверь, ул. Садовая, 5')", buildingId, _manProcId)
        Dim registryId = Guid.NewGuid()
        Dim claimId = Guid.NewGuid()
        SchemaDatabase.Execute("INSERT INTO CreditorRegistry (registry_id, manproc_id, contact_id, name, queue, part, creditor_no, date_in, building_id) VALUES (@p0, @p1, @p2, 'ПАО Банк', 100, 0, 1, @p3, @p4)",
                registryId, _manProcId, _creditorId, _claimDate, buildingId)
        SchemaDatabase.Execute("INSERT INTO CreditorClaim (claim_id, registry_id, manproc_id, contact_id, root_id, claim, building_id, building_info, building_sum, building_rest, date_in, include, number_line) VALUES (@p0, @p1, @p2, @p3, @p0, 'Договор участия № 12', @p4, 'кв. 45', 3500000, 500000, @p5, true, 1)",
                claimId, registryId, _manProcId, _creditorId, buildingId, _claimDate)
        Dim context As New RegistryBuildingsContext(_manProcId, New Date(2024, 6, 1), False, Nothing)

        Dim registry As New ERegistryBuildings()
        registry.Eval(context)

        Dim building = registry.Children.Single()
        Dim claim = building.Children.OfType(Of EClaimBuildings)().Single()
        Dim summary = building.Children.OfType(Of EBuildingSummary)().Single()
        Assert.Equal("Дом 1, г. Тверь, ул. Садовая, 5", Attr(building, "nameaddress"))
        Assert.Equal("3.1", Attr(claim, "creditor_number"))
        Assert.Equal("кв. 45", Attr(claim, "building_info"))
        Assert.Equal(500000D.ToString("N2", Globalization.CultureInfo.GetCultureInfo("ru-RU")), Attr(summary, "sum_rest"))
    End Sub

    <Fact>
    Public Sub TeamCostsAccrueUpToTheDateAskedOnly()
        SchemaDatabase.Execute("INSERT INTO ManagerProcedureTeam (team_id, manproc_id, category_id, amount, regularity, starting_date, expiration_type, expiration_date) VALUES (@p0, @p1, @p2, 3000, 1, @p3, 0, @p4)",
                Guid.NewGuid(), _manProcId, Guid.Empty, New Date(2024, 2, 1), New Date(2024, 12, 31))
        Dim procedure = Data.BO.ManagerProcedureBO.GetByManProcId(_manProcId).ManagerProcedure(0)

        Dim total = New OutsourceVolumeCalculator(procedure).CalcTotalAtDate(New Date(2024, 2, 16), {Guid.Empty}, New Date(2024, 12, 31))

        Assert.Equal(1500D, total)
    End Sub

    <Fact>
    Public Sub FictitiousBankruptcyConclusionWeighsTheCurrentLiquidityOfTheFirstAndLastBalance()
        Dim documentId = Settings.FICTBANKRUPT
        SchemaDatabase.Execute("INSERT INTO Document (document_id, name, template, extend, type, custom, onblank) VALUES (@p0, 'Заключение', 'fb.xslt', 'html', 1, false, false)", documentId)
        Dim names = {"FICTBANKRUPT.KCURL.BEGIN", "FICTBANKRUPT.KCURL.END", "FICTBANKRUPT.KCURL.CONCLUSION", "FICTBANKRUPT.KCURL.RATE.DESC"}
        For i As Integer = 0 To names.Length - 1
            SchemaDatabase.Execute("INSERT INTO Params (name, type, datasource, dataname, param_id, visible) VALUES (@p0, 1, 'preconstructed', @p0, @p1, true)", names(i), Util.ConvertLongToGuid(900301 + i))
            SchemaDatabase.Execute("INSERT INTO DocumentParams (document_id, param_id) VALUES (@p0, @p1)", documentId, Util.ConvertLongToGuid(900301 + i))
        Next
        Directory.CreateDirectory(Path.Combine(AppContext.BaseDirectory, "xslt"))
        File.WriteAllText(Path.Combine(AppContext.BaseDirectory, "xslt", "fb.xslt"),
            "<xsl:stylesheet version=""1.0"" xmlns:xsl=""http://www.w3.org/1999/XSL/Transform""><xsl:template match=""/parameters""><html><body><xsl:copy-of select="".""/></body></html></xsl:template></xsl:stylesheet>", Encoding.UTF8)
        Dim finanalizId = Guid.NewGuid()
        SchemaDatabase.Execute("INSERT INTO Finanaliz (finanaliz_id, manproc_id, active, unit) VALUES (@p0, @p1, true, 'руб.')", finanalizId, _manProcId)
        ' Quick assets over current obligations: 50 / 100 at the first balance, 300 / 200 at the last.
        SchemaDatabase.Execute("INSERT INTO FinanalizDataNb (data_id, finanaliz_id, date_pick, cr90, lease, b1230, b1510) VALUES (@p0, @p1, @p2, '0', '0', 50, 100), (@p3, @p1, @p4, '0', '0', 300, 200)",
                Guid.NewGuid(), finanalizId, New Date(2023, 1, 1), Guid.NewGuid(), New Date(2024, 1, 1))
        SchemaDatabase.Execute("DO $$ DECLARE c text; BEGIN FOR c IN SELECT column_name FROM information_schema.columns WHERE table_name = 'finanalizdatanb' AND data_type IN ('numeric', 'double precision') LOOP " &
                "EXECUTE format('UPDATE FinanalizDataNb SET %I = 0 WHERE %I IS NULL', c, c); END LOOP; END $$")

        Dim gen As New FBGenerator(_manProcId, _managerId, _procedureId, _deptorId, finanalizId)
        gen.PrepareParameters(documentId)
        Dim xml As String = Nothing
        gen.OutputBuffer(xml)

        Assert.Contains("KCURL.BEGIN""><![CDATA[" & 0.5.ToString() & "]]>", xml)
        Assert.Contains("KCURL.END""><![CDATA[" & 1.5.ToString() & "]]>", xml)
        Assert.Contains("KCURL.CONCLUSION""><![CDATA[достаточности]]>", xml)
        Assert.Contains("KCURL.RATE.DESC""><![CDATA[роста]]>", xml)
    End Sub

    <Fact>
    Public Sub ExternalManagementPlanChargesTheRefinancingRateOnTheThirdQueueForThirteenMonths()
        Dim documentId = Settings.VUPLAN
        SchemaDatabase.Execute("INSERT INTO Document (document_id, name, template, extend, type, custom, onblank) VALUES (@p0, 'План', 'vu.xslt', 'html', 1, false, false)", documentId)
        SchemaDatabase.Execute("INSERT INTO Params (name, type, datasource, dataname, param_id, visible) VALUES ('Проценты', 1, 'preconstructed', 'VUPLAN.PENALTIES', @p0, true)", Util.ConvertLongToGuid(900321))
        SchemaDatabase.Execute("INSERT INTO DocumentParams (document_id, param_id) VALUES (@p0, @p1)", documentId, Util.ConvertLongToGuid(900321))
        Directory.CreateDirectory(Path.Combine(AppContext.BaseDirectory, "xslt"))
        File.WriteAllText(Path.Combine(AppContext.BaseDirectory, "xslt", "vu.xslt"),
            "<xsl:stylesheet version=""1.0"" xmlns:xsl=""http://www.w3.org/1999/XSL/Transform""><xsl:template match=""/parameters""><html><body><xsl:copy-of select="".""/></body></html></xsl:template></xsl:stylesheet>", Encoding.UTF8)
        Dim finanalizId = Guid.NewGuid()
        SchemaDatabase.Execute("INSERT INTO Finanaliz (finanaliz_id, manproc_id, active, unit, refinancing_rate) VALUES (@p0, @p1, true, 'руб.', 0.08)", finanalizId, _manProcId)
        SchemaDatabase.Execute("INSERT INTO FinanalizDataNb (data_id, finanaliz_id, date_pick) VALUES (@p0, @p1, @p2)", Guid.NewGuid(), finanalizId, New Date(2024, 1, 1))
        Dim registryId = Guid.NewGuid()
        Dim claimId = Guid.NewGuid()
        SchemaDatabase.Execute("INSERT INTO CreditorRegistry (registry_id, manproc_id, contact_id, name, queue, part, creditor_no, date_in) VALUES (@p0, @p1, @p2, 'ПАО Банк', 3, 4, 2, @p3)",
                registryId, _manProcId, _creditorId, _claimDate)
        SchemaDatabase.Execute("INSERT INTO CreditorClaim (claim_id, registry_id, manproc_id, contact_id, root_id, claim, claim_sum, date_in, claim_date, include, number_line) VALUES (@p0, @p1, @p2, @p3, @p0, 'Поставка', 100000, @p4, @p4, true, 1)",
                claimId, registryId, _manProcId, _creditorId, _claimDate)

        Dim gen As New VUGenerator(_manProcId, _managerId, _procedureId, _deptorId, finanalizId)
        gen.PrepareParameters(documentId)
        Dim xml As String = Nothing
        gen.OutputBuffer(xml)

        ' The procedure starts on 1 January: 29 days of the first month (644.44), then 12 months of 30 days (666.67 each).
        Assert.Contains("составит " & 8644.48.ToString(".00") & " рублей", xml)
    End Sub

    <Fact>
    Public Sub CashWithoutCurrencyIsListedInThePropertyTable()
        SchemaDatabase.Execute("INSERT INTO ItemList (item_id, manproc_id, group_id, name, is_personal, json) VALUES (@p0, @p1, @p2, 'Наличные', true, @p3)",
                Guid.NewGuid(), _manProcId, DBCommon.GetGuid(DBCommon.SystemPersonalItemGroups.Cash),
                "{""vid"":1,""valuta"":null,""report_string"":""Cash desk"",""balance"":""500"",""object_not_in_KM"":false}")

        Dim table = New PersonalItemTable(_manProcId).GetPersonalItemTable()

        Assert.Contains("<td>Cash desk</td>", table)
    End Sub

    <Fact>
    Public Sub DocumentSavedForASpreadsheetKeepsTheHtmlFileItReturns()
        Dim folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))

        Dim html = GeneratorUtil.SaveDataDocumentToFolder(Guid.Empty, Guid.NewGuid(), folder, Encoding.UTF8.GetBytes("<html><body>Опись</body></html>"), False, False)

        Assert.True(File.Exists(html))
    End Sub

    <Fact>
    Public Sub DocumentSavedUnderALongFolderNameKeepsItsHtmlExtension()
        Dim parent = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))).FullName
        Dim folder = Path.Combine(parent, New String("a"c, 220))

        Dim html = GeneratorUtil.SaveDataDocumentToFolder(Guid.Empty, Guid.NewGuid(), folder, Encoding.UTF8.GetBytes("<html><body>Опись</body></html>"), False, False)

        ' The name is cut to 244 characters, its ".html" kept once.
        Assert.Equal(folder.Substring(0, 239) & ".html", html)
        Assert.True(File.Exists(html))
    End Sub

    <Fact>
    Public Sub TeamRowEndingBeforeItStartsAddsNothingToTheOutsourceTotal()
        Dim categoryId = Guid.NewGuid()
        SchemaDatabase.Execute("INSERT INTO ManagerProcedureTeam (team_id, manproc_id, category_id, amount, regularity, starting_date, expiration_type, expiration_date) VALUES (@p0, @p1, @p2, 3000, 1, @p3, 0, @p4)",
                Guid.NewGuid(), _manProcId, categoryId, New Date(2024, 3, 1), New Date(2024, 2, 1))
        Dim calculator As New OutsourceVolumeCalculator(Data.BO.ManagerProcedureBO.GetByManProcId(_manProcId).ManagerProcedure(0))

        Assert.Equal(0D, calculator.CalcTotalAtDate(New Date(2024, 6, 1), {categoryId}, New Date(2024, 12, 31)))
    End Sub

    Private Shared Function Attr(element As CS.ReportLib.Element, name As String) As Object
        Return element.GetAttributes().Cast(Of CS.ReportLib.IAttribute)().First(Function(a) a.Name = name).Value
    End Function

End Class
