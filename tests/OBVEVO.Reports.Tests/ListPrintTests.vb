Imports System.IO
Imports DocumentFormat.OpenXml.Packaging
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Reports.BO

''' <summary>
''' The sections' list prints (ReportBO) on the same database: the XML each writes, through its template of
''' xslt/reports, into the document Word or Excel (the stand-ins) opens from the program's temporary folder.
''' </summary>
Partial Public Class RegistryAndEstateTests

    ''' <summary>Runs a print; returns the message boxes it showed and the new file of the pattern in the temporary folder.</summary>
    Private Shared Function Print(job As Action, pattern As String, ByRef document As String) As List(Of String)
        Dim before = Directory.GetFiles(Settings.Instance.TempFolder, pattern)
        Dim boxes = MessageBoxes.Closed(job)
        document = Directory.GetFiles(Settings.Instance.TempFolder, pattern).Except(before).SingleOrDefault()
        Return boxes
    End Function

    <Fact>
    Public Sub ContactListPrintsTheContactInWord()
        Dim contacts = ContactBO.GetByFilter(New ContactDS(), _procedureId, _deptorId, String.Empty, New ArrayList(), True)
        Dim document As String = Nothing

        Assert.Empty(Print(Sub() ReportBO.PrintContactList(contacts.Contact.ToList()), "ContactList_*.doc", document))

        Using package = WordprocessingDocument.Open(document, False)
            Dim rows = package.MainDocumentPart.Document.Body.Descendants(Of DocumentFormat.OpenXml.Wordprocessing.TableRow)()
            Assert.Contains(rows, Function(r) r.InnerText.StartsWith("1ПАО Банк"))
        End Using
        File.Delete(document)
    End Sub

    <Fact>
    Public Sub DebtorListPrintsTheDebtorInExcel()
        Dim document As String = Nothing

        Assert.Empty(Print(Sub() ReportBO.PrintDeptorList(DeptorBO.GetAll(True, Nothing)), "Список_процедур_*.xls", document))

        Assert.Matches("<td>1</td>\s*<td>ООО ""Ромашка""</td>", File.ReadAllText(document))
        File.Delete(document)
    End Sub

    <Fact>
    Public Sub MassGroupListCountsAnItemWithoutPrices()
        Dim groupId = Guid.NewGuid()
        SchemaDatabase.Execute("UPDATE Deptor SET fullname = name WHERE deptor_id = @p0", _deptorId)
        SchemaDatabase.Execute("INSERT INTO ItemGroup (group_id, manproc_id, name) VALUES (@p0, @p1, 'Транспорт')", groupId, _manProcId)
        SchemaDatabase.Execute("INSERT INTO ItemList (item_id, manproc_id, group_id, name, price_balance, item_exclude, item_sold) VALUES (@p0, @p1, @p2, 'Автомобиль', 1500, false, false)",
                Guid.NewGuid(), _manProcId, groupId)
        Dim document As String = Nothing

        Assert.Empty(Print(Sub() ReportBO.PrintMassGroupsList(_manProcId), "MassGroupList_*.doc", document))

        Using package = WordprocessingDocument.Open(document, False)
            Dim rows = package.MainDocumentPart.Document.Body.Descendants(Of DocumentFormat.OpenXml.Wordprocessing.TableRow)()
            Assert.Contains(rows, Function(r) r.InnerText.StartsWith("Транспорт1"))
        End Using
        File.Delete(document)
    End Sub
End Class
