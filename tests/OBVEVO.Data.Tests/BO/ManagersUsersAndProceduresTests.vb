Imports System.IO
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Domain
Imports OBVEVO.Domain.Logs

''' <summary>
''' The BOs of the managers, users, procedures and the file store on a database made from the
''' schema, with the file store in a folder of its own.
''' </summary>
Public Class ManagersUsersAndProceduresTests
    Implements IDisposable

    Private ReadOnly _folder As String = Path.Combine(Path.GetTempPath(), "ama-bo-procedures-" & Guid.NewGuid().ToString("N"))
    ' The file store root comes from the program's settings file (FMPATH).
    Private ReadOnly _database As New SchemaDatabase("<FMPATH>" & Path.Combine(_folder, "fm") & "</FMPATH>")

    Private Shared Function NewManager(lastName As String, firstName As String, middleName As String) As Guid
        Dim ds As New ManagerDS()
        Dim row = ManagerBO.NewManagerRow(ds)
        row.lastname = lastName
        row.firstname = firstName
        row.middlename = middleName
        ds.Manager.AddManagerRow(row)
        Return ManagerBO.CreateEnterprise(ds)
    End Function

    Private Shared Function NewProcedure(managerId As Guid, debtorName As String, type As DBCommon.ManagerProcedureType, Optional closed As Boolean = False) As ManagerProcedureDS.ManagerProcedureRow
        Dim debtors As New DeptorDS()
        Dim debtor = DeptorBO.NewDeptorRow(debtors)
        debtor.name = debtorName
        debtors.Deptor.AddDeptorRow(debtor)
        Dim ds As New ManagerProcedureDS()
        Dim row = ManagerProcedureBO.NewManagerProcedureRow(ds)
        row.manager_id = managerId
        row.deptor_id = DeptorBO.Create(debtors)
        row.procedure_id = DBCommon.GetGuid(type)
        row.procedure_start = New Date(2024, 3, 1)
        row.closed = closed
        ds.ManagerProcedure.AddManagerProcedureRow(row)
        Return ManagerProcedureBO.GetByManProcId(ManagerProcedureBO.Create(ds, Nothing)).ManagerProcedure(0)
    End Function

    <Fact>
    Public Sub SystemTableKeepsTheVersionAndAddsOrChangesKeys()
        Assert.Equal(DBCommon.GetDBMasterVersion(), SystemBO.GetSystemTableValue("VERSION"))
        Assert.Equal("", SystemBO.GetSystemTableValue("PATHBACKUP"))

        SystemBO.SetSystemTableValue("PATHBACKUP", "/backup/a")
        SystemBO.SetSystemTableValue("PATHBACKUP", "/backup/b")

        Assert.Equal("/backup/b", SystemBO.GetSystemTableValue("PATHBACKUP", DB.g_Connection))
    End Sub

    <Fact>
    Public Sub UserSignsInWithLoginAndHashAndIsListedByWhetherHeHasAManager()
        Dim managerId = NewManager("Петров", "Пётр", "Петрович")
        For Each user In {("petrov", managerId), ("group", Guid.Empty)}
            Dim ds As New UserDS()
            Dim row = UserBO.NewContactRow(ds)
            row.login = user.Item1
            row.password = "hash-" & user.Item1
            If user.Item2 <> Guid.Empty Then row.manager_id = user.Item2
            ds.User.AddUserRow(row)
            UserBO.Create(ds)
        Next

        Assert.True(UserBO.IsValidLoginPassword("petrov", "hash-petrov"))
        Assert.False(UserBO.IsValidLoginPassword("petrov", "hash-group"))
        Assert.False(UserBO.IsValidLoginPassword("nobody", "hash-petrov"))
        Assert.Equal({"petrov"}, UserBO.GetProUsers().User.Select(Function(u) u.login))
        Assert.Equal({"group"}, UserBO.GetEnterpriseUsers().User.Select(Function(u) u.login))
        Assert.Equal(managerId, UserBO.GetByLogin("petrov").User.Single().manager_id)
    End Sub

    <Fact>
    Public Sub LicensedManagerIsRecordedOnceAndProceduresOfDebtorsHisLicenceDataLacksAreTakenOut()
        Dim managerId = NewManager("Петров", "Пётр", "Петрович")
        Dim kept = NewProcedure(managerId, "ООО ""Ромашка""", DBCommon.ManagerProcedureType.CompetitiveProceedingsNew)
        Dim manager = ManagerBO.GetById(managerId).Manager(0)
        Assert.True(ManagerBO.IsDeptorInfoEmpty(manager))

        Dim record = ManagerBO.CreateManagerRecord("Пётр", "Петрович", "Петров", "123", True)
        Assert.Equal(managerId.ToString(), record.manager_id)
        Assert.Equal(managerId, UserBO.GetByLogin(record.login).User.Single().manager_id)
        Assert.Equal(record.login, ManagerBO.CreateManagerRecord("Пётр", "Петрович", "Петров", "123", True).login)
        Assert.Equal(1, UserBO.GetAll().User.Count)
        Assert.False(ManagerBO.IsDeptorInfoEmpty(manager))
        Assert.True(ManagerBO.ValidateAMABeforeRunning().IsValid)

        Dim added = NewProcedure(managerId, "ООО ""Лютик""", DBCommon.ManagerProcedureType.ObservationNew)
        Assert.False(ManagerBO.IsDeptorInfoCorrect(managerId))
        Assert.False(ManagerBO.ValidateAMABeforeRunning().IsValid)
        Dim journal = ManagerBO.MakeCorrectionJournal(managerId)
        Dim text As New System.Text.StringBuilder()
        journal.FormatJournal(text)
        Assert.Contains("Лютик", text.ToString())
        Assert.DoesNotContain("Ромашка", text.ToString())

        DeptorBO.RestoreDeptors(managerId, journal)
        Assert.True(ManagerBO.IsDeptorInfoCorrect(managerId))
        Assert.Equal({kept.manproc_id}, ManagerProcedureBO.GetByManagerId(managerId).ManagerProcedure.Select(Function(p) p.manproc_id))
    End Sub

    <Fact>
    Public Sub ManagersProceduresAreListedWithTheirDebtorsAndOnlyOpenOnesWhenAsked()
        Dim managerId = NewManager("Петров", "Пётр", "Петрович")
        Dim other = NewManager("Сидоров", "Семён", "Семёнович")
        Dim open = NewProcedure(managerId, "ООО ""Ромашка""", DBCommon.ManagerProcedureType.CompetitiveProceedingsNew)
        NewProcedure(managerId, "ООО ""Лютик""", DBCommon.ManagerProcedureType.ObservationNew, closed:=True)
        NewProcedure(other, "ООО ""Василёк""", DBCommon.ManagerProcedureType.ObservationNew)

        Dim listed = ViewManagerProcedureListBO.GetManagerProcedureListByManager(False, managerId).ViewManagerProcedureList.Single()
        Assert.Equal(open.manproc_id, listed.manproc_id)
        Assert.Equal("ООО ""Ромашка""", listed.d_name)
        Assert.Equal("Конкурсное производство", listed.procedure_type_name)
        Assert.Equal(2, ViewManagerProcedureListBO.GetManagerProcedureListByManager(True, managerId).ViewManagerProcedureList.Count)
        Assert.Equal(3, ViewManagerProcedureListBO.GetManagerProcedureList(True).ViewManagerProcedureList.Count)
        Assert.Equal(open.manproc_id, ManagerProcedureBO.GetManProcID(managerId, open.procedure_id, open.deptor_id))
        Assert.Equal(Guid.Empty, ManagerProcedureBO.GetManProcID(other, open.procedure_id, open.deptor_id))
        Assert.Equal("Петров П.П.", ManagerBO.GetManagerName(managerId, True))
        Assert.Equal("П.П. Петров", ManagerBO.GetManagerName(managerId, True, Nothing, True))
    End Sub

    <Fact>
    Public Sub ProcedureFolderIsNamedAfterManagerDebtorAndTypeAndMovesToTheArchiveWhenClosed()
        Dim managerId = NewManager("Петров", "Пётр", "Петрович")
        Dim procedure = NewProcedure(managerId, "ООО «Ромашка»", DBCommon.ManagerProcedureType.CompetitiveProceedingsNew)
        Dim openFolder = Path.Combine(_folder, "fm", "Документы Петров ПП", "ООО Ромашка, КП")

        Assert.Equal(openFolder, FileStorageBO.GetProcedureFolderPath(procedure.manproc_id))
        Dim outgoing = FileStorageBO.CreateCorespondenceFolder(procedure.manproc_id)
        File.WriteAllText(Path.Combine(outgoing, "letter.txt"), "text")

        ManagerProcedureBO.CloseProcedure(managerId, procedure.procedure_id, procedure.deptor_id, True)

        Dim archived = Path.Combine(_folder, "fm", "Документы Петров ПП", "Архив", "ООО Ромашка, КП")
        Assert.Equal(archived, FileStorageBO.GetFolderByManProcId(procedure.manproc_id))
        Assert.True(File.Exists(Path.Combine(archived, "Корреспонденция", "letter.txt")))
        Assert.False(Directory.Exists(openFolder))
        Assert.True(ManagerProcedureBO.GetByManProcId(procedure.manproc_id).ManagerProcedure(0).closed)
    End Sub

    <Fact>
    Public Sub ProcedureMovedToTakesItsClaimsAlongAndADeletedOneLeavesNothingBehind()
        Dim managerId = NewManager("Петров", "Пётр", "Петрович")
        Dim source = NewProcedure(managerId, "ООО ""Ромашка""", DBCommon.ManagerProcedureType.ObservationNew)
        Dim registryId = Guid.NewGuid()
        SchemaDatabase.Execute("INSERT INTO CreditorRegistry (registry_id, manproc_id) VALUES (@p0, @p1)", registryId, source.manproc_id)
        SchemaDatabase.Execute("INSERT INTO CreditorClaim (claim_id, manproc_id, registry_id, claim_sum) VALUES (@p0, @p1, @p2, 1500)", Guid.NewGuid(), source.manproc_id, registryId)

        Dim moved = ManagerProcedureBO.Move(managerId, source.procedure_id, source.deptor_id, DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedingsNew))
        ManagerProcedureBO.DuplicateRelated(source.manproc_id, moved.manproc_id, moved)

        Assert.Equal("КП", moved.p_shortname)
        Dim copied = CreditorClaimBO.GetAllByManProcId(moved.manproc_id).CreditorClaim.Single()
        Assert.Equal(1500D, copied.claim_sum)
        Assert.NotEqual(registryId, copied.registry_id)
        Assert.Equal(moved.manproc_id, SchemaDatabase.Scalar("SELECT manproc_id FROM CreditorRegistry WHERE registry_id = @p0", copied.registry_id))

        ManagerProcedureBO.CascadeDelete(managerId, source.procedure_id, source.deptor_id)

        Assert.Empty(ManagerProcedureBO.GetByManProcId(source.manproc_id).ManagerProcedure)
        Assert.Empty(CreditorClaimBO.GetAllByManProcId(source.manproc_id).CreditorClaim)
        Assert.Equal(0L, SchemaDatabase.Scalar("SELECT COUNT(*) FROM CreditorRegistry WHERE manproc_id = @p0", source.manproc_id))
        Assert.Single(CreditorClaimBO.GetAllByManProcId(moved.manproc_id).CreditorClaim)
    End Sub

    <Fact>
    Public Sub ActionDeadlineCountsFromTheProcedureDateUnlessTheUserSetIt()
        Dim managerId = NewManager("Петров", "Пётр", "Петрович")
        Dim procedure = NewProcedure(managerId, "ООО ""Ромашка""", DBCommon.ManagerProcedureType.CompetitiveProceedingsNew)
        Dim calendarDays = Guid.NewGuid()
        Dim workDays = Guid.NewGuid()
        ' The procedure starts on Friday 1 March 2024.
        SchemaDatabase.Execute("INSERT INTO ActionList (action_id, procedure_id, name, deadline, from_date, skip_months, skip_days, work_days, priority) VALUES " &
                "(@p0, @p1, 'Публикация', 1, 'procedure_start', '1', 10, 'false', 1), (@p2, @p1, 'Уведомление', 1, 'procedure_start', '0', 3, 'true', 2)",
                calendarDays, procedure.procedure_id, workDays)
        SchemaDatabase.Execute("INSERT INTO ActionStatus (action_id, manproc_id, deadline_modified, planned_date) VALUES (@p0, @p1, false, '2024-03-20')", workDays, procedure.manproc_id)

        Dim actions = ViewMngProcActionBO.GetById(managerId, procedure.procedure_id, procedure.deptor_id).ViewMngProcAction
        Dim description As String = Nothing
        Assert.Equal("11.04.2024", ViewMngProcActionBO.GetActionDeadline(actions.Single(Function(a) a.action_id = calendarDays), procedure, description))
        Assert.Equal("Не позднее 1 мес. 10 дн. с даты введения процедуры", description)
        Dim notice = ViewMngProcActionBO.GetOneById(managerId, procedure.procedure_id, procedure.deptor_id, workDays).ViewMngProcAction.Single()
        Assert.Equal("06.03.2024", ViewMngProcActionBO.GetActionDeadline(notice, procedure, description))

        SchemaDatabase.Execute("UPDATE ActionStatus SET deadline_modified = true WHERE action_id = @p0", workDays)
        notice = ViewMngProcActionBO.GetOneById(managerId, procedure.procedure_id, procedure.deptor_id, workDays).ViewMngProcAction.Single()
        Assert.Equal("20.03.2024", ViewMngProcActionBO.GetActionDeadline(notice, procedure, description))
        Assert.Equal("06.03.2024", ViewMngProcActionBO.GetDeadlineAuto(notice, procedure))
    End Sub

    <Fact>
    Public Sub JournalIsFilteredByAuthorAndSectionAndReadPageByPage()
        Dim managerId = NewManager("Петров", "Пётр", "Петрович")
        Dim procedure = NewProcedure(managerId, "ООО ""Ромашка""", DBCommon.ManagerProcedureType.CompetitiveProceedingsNew)
        Dim users As New UserDS()
        Dim user = UserBO.NewContactRow(users)
        user.login = "petrov"
        users.User.AddUserRow(user)
        UserBO.Create(users)
        For i = 1 To 3
            LogsController.AddInfoToLogAboutGenerationDocument(procedure.manproc_id, user.user_id, "Отчёт " & i, "/fm/report" & i & ".docx")
        Next
        LogsController.RecordNewLogInfo(procedure.manproc_id, Guid.Empty, Domain.Logs.ActionType.DeleteRecord, Domain.Logs.SectionType.Contacts, "Контрагент", "Contact", Guid.NewGuid())

        Dim filter As New GARTARO.Domain.UserActionLogFilter() With {.AuthorUsername = "petrov", .SortBy = GARTARO.Domain.UserActionLogSortBy.Description}
        Assert.Equal(3, LogsBO.GetLogRowsCount(filter))
        Dim secondPage = LogsBO.GetLogsByPage(2, 2, filter).Logs.Single()
        Assert.Equal("Отчёт 3", secondPage.description)
        Assert.Equal("ООО ""Ромашка"", КП", secondPage._procedure_name)
        Dim info = LogsController.GetLogInfo(secondPage)
        Assert.Equal(Domain.Logs.ActionType.GenerateDocument, info.ActionType)
        Assert.Equal("/fm/report3.docx", info.FilePath)
        Assert.Equal(1, LogsBO.GetLogRowsCount(New GARTARO.Domain.UserActionLogFilter() With {.NameSection = Domain.Logs.SectionType.Contacts.GetDatabaseValue()}))
    End Sub

    <Fact>
    Public Sub ClaimChangesGatheredForTheRegistryAreWrittenOnceUnderItsSection()
        Dim procedure = NewProcedure(NewManager("Петров", "Пётр", "Петрович"), "ООО ""Ромашка""", DBCommon.ManagerProcedureType.CompetitiveProceedingsNew)
        Dim claims As New CreditorRegistryDS()
        Dim claim = claims.CreditorClaim.NewCreditorClaimRow()
        claim.claim_id = Guid.NewGuid()
        claims.CreditorClaim.AddCreditorClaimRow(claim)
        Dim logs As New LogsDS()
        Dim controller As New LogsController(logs)
        controller.AddLogsToRow(claim, "Создана запись Требование первой очереди", "Требование кредитора ООО ""Банк"", размер: 100", Guid.Empty, procedure.manproc_id, True, False)
        Assert.Equal(1, logs.Logs.Count)
        controller.SaveLogsToDB()
        controller.SaveLogsToDB()

        Dim filter As New GARTARO.Domain.UserActionLogFilter() With {.NameSection = Domain.Logs.SectionType.CreditorClaims.GetDatabaseValue()}
        Dim saved = LogsBO.GetLogsByPage(1, 10, filter).Logs.Single()
        Assert.Equal("Создана запись Требование первой очереди", saved.act_event)
        Assert.Equal(claim.claim_id, saved.id_record)
    End Sub

    <Fact>
    Public Sub ProcedureSearchFindsTheDebtorNameAmongTheProceduresOfTheQueriedManager()
        Dim first = NewManager("Петров", "Пётр", "Петрович")
        Dim own = NewProcedure(first, "ООО ""Ромашка""", DBCommon.ManagerProcedureType.CompetitiveProceedingsNew)
        NewProcedure(first, "ООО ""Лютик""", DBCommon.ManagerProcedureType.CompetitiveProceedingsNew)
        NewProcedure(NewManager("Иванов", "Иван", "Иванович"), "АО ""Ромашка""", DBCommon.ManagerProcedureType.CompetitiveProceedingsNew)

        Dim query As New OBVEVO.Domain.Efrsb.CreditorSelectForEfsrb.QueryManagerProcedure() With {.QueryText = "ромашка", .ManagerId = first}
        Assert.Equal({own.manproc_id}, ManagerProcedureBO.FindByDebtorName(query).Select(Function(found) CType(CObj(found).ManProcId, Guid)))
        query.ManagerId = Nothing
        Assert.Equal(2, ManagerProcedureBO.FindByDebtorName(query).Count)
    End Sub

    <Fact>
    Public Sub TheUsersSavedFiltersReadBackAndFiltersHoldingAnotherTypeAreRefused()
        GARTARO.Filters.Core.UserFilter.IsUserDirectory = True
        GARTARO.Filters.Core.UserFilter.UserFilterTypeEnum = GetType(AMAFilterTypes)
        Dim filters = GARTARO.Filters.Core.UserFilter.Instance
        Dim key = AMAFilterTypes.RegistryClaim.ToString()
        filters.FillStreamFromBytes(Nothing)
        FilterStorageBO.SaveFilters()
        Assert.Empty(MessageBoxes.Closed(Sub() FilterStorageBO.InitFilters()))
        Assert.Empty(filters.GetNamedCustomDBFilters(key))

        Dim other As New MemoryStream()
        Call New System.Runtime.Serialization.Formatters.Soap.SoapFormatter().Serialize(other, New Collections.Hashtable From {{key, New Collections.ArrayList From {New Uri("http://localhost/")}}})
        Dim read As Boolean
        Assert.Single(MessageBoxes.Closed(Sub() read = filters.FillStreamFromBytes(other.ToArray())))
        Assert.False(read)
        Assert.Empty(filters.GetNamedCustomDBFilters(key))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _database.Dispose()
        If Directory.Exists(_folder) Then Directory.Delete(_folder, True)
    End Sub
End Class
