Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Reports

''' <summary>
''' Printing a document from the document forms (132 ActionEditForm, 140 ActionDocumentForm): 098's report.xsl, a form of
''' 098's templates. Both forms hold WPF's ElementHost, so Mono cannot load their type (README, "Not runnable here"); the
''' completion callback and "Сформировать" run through the code they call.
''' </summary>
<Collection("database")>
Public Class DocumentFormTests
    Implements IDisposable

    Private ReadOnly _database As New SchemaDatabase()
    Private ReadOnly _manProcId As Guid = Guid.NewGuid()
    Private ReadOnly _managerId As Guid = Guid.NewGuid()
    Private ReadOnly _deptorId As Guid = Guid.NewGuid()
    Private ReadOnly _creditorId As Guid = Guid.NewGuid()
    Private ReadOnly _actionId As Guid = Guid.NewGuid()
    Private ReadOnly _documentId As Guid = Util.ConvertLongToGuid(900101)
    Private ReadOnly _procedureId As Guid = DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedings)

    Public Sub New()
        SchemaDatabase.Execute("INSERT INTO Deptor (deptor_id, name) VALUES (@p0, 'ООО Ромашка')", _deptorId)
        SchemaDatabase.Execute("INSERT INTO Manager (manager_id, lastname, firstname, middlename) VALUES (@p0, 'Иванов', 'Иван', 'Иванович')", _managerId)
        SchemaDatabase.Execute("INSERT INTO ManagerProcedure (manproc_id, manager_id, procedure_id, deptor_id) VALUES (@p0, @p1, @p2, @p3)", _manProcId, _managerId, _procedureId, _deptorId)
        SchemaDatabase.Execute("INSERT INTO Contact (contact_id, type_id, lastname, inn) VALUES (@p0, @p1, 'ПАО Банк', '7700000001')", _creditorId, DBCommon.GetGuid(DBCommon.ContactType.Company))
        SchemaDatabase.Execute("INSERT INTO Document (document_id, name, template, extend, type, custom, onblank) VALUES (@p0, 'Уведомление кредитора', 'report.xsl', 'html', @p1, false, false)", _documentId, CInt(DBCommon.DocumentType.Request))
        SchemaDatabase.Execute("INSERT INTO Params (name, type, datasource, dataname, param_id, visible) VALUES ('Кредитор', 1, 'custom', 'creditor.name', @p0, true)", Util.ConvertLongToGuid(900102))
        SchemaDatabase.Execute("INSERT INTO DocumentParams (document_id, param_id) VALUES (@p0, @p1)", _documentId, Util.ConvertLongToGuid(900102))
        ' The lookups' shared filters, which the program registers before any lookup opens; the "creditor" row's dialog is one.
        ManagerProcedureForms.LookupFilterRegistry.RegisterFilters()
    End Sub

    ''' <summary>
    ''' The callback writes the meeting's creditors into the "creditor" parameter (MasterDialogs.SetList, as
    ''' MessageObjectCommand's callback calls it); "Сформировать" makes the document from the parameters
    ''' (GenerationBO.GenerateDocument2, as DocumentGenerationService calls it).
    ''' </summary>
    <Fact>
    Public Sub TheCallbacksCreditorReachesTheDocument()
        Using grid As New Xceed.Grid.GridControl(), main As New System.Windows.Forms.Form()
            GAppContext.Instance.MainForm = main
            Dim context As New GenerationContext()
            Dim generator As New DocumentGenerator(_documentId, _manProcId, _managerId, _procedureId, _deptorId, _actionId, Util.ConvertLongToGuid(1), False, False)
            generator.PrepareParameters(_documentId)
            context.paramCache.Merge(generator.Params)
            grid.DataSource = context.paramCache.Props

            Dim dialogs As New MasterDialogs(context, generator, _manProcId, _managerId, _procedureId, _deptorId, 0, "", grid, False)
            dialogs.SetList("creditor", _creditorId, New List(Of Guid) From {_creditorId})
            dialogs.Dialog.Close()

            ' The program's option "documents in HTML" keeps the document readable here; then Word (the stand-in) saves it as .doc.
            Settings.Instance.AGenerateDocsInHtml = True
            Dim made = BO.GenerationBO.GenerateDocument2(DocumentBO.GetRowById(_documentId), generator, context.paramCache.Props)
            Assert.Contains("ПАО Банк", File.ReadAllText(made))
            Settings.Instance.AGenerateDocsInHtml = False
            Assert.True(File.Exists(BO.ComBO.HtmlToWord2(made)))
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _database.Dispose()
    End Sub
End Class
