Imports System.Data.SqlClient
Imports System.IO
Imports OBVEVO.Common.CS
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Data.BO.Mail

''' <summary>
''' The BOs of correspondence, accounts, meetings, estate and documents on a database made from
''' the schema.
''' </summary>
Public Class CorrespondenceAccountsMeetingsAndEstateTests
    Implements IDisposable

    Private ReadOnly _database As New SchemaDatabase()
    Private ReadOnly _manProcId As Guid = Guid.NewGuid()

    Public Sub Dispose() Implements IDisposable.Dispose
        _database.Dispose()
    End Sub

    Private Function NewMailOut(number As String, sent As Date, Optional isList As Boolean = False) As Guid
        Dim ds As New MailOutDS()
        Dim row = MailOutBO.NewMailOutRow(ds)
        row.manproc_id = _manProcId
        row.mail_number = number
        row.send_date = sent
        row.is_list = isList
        ds.MailOut.AddMailOutRow(row)
        Return MailOutBO.Create(ds)
    End Function

    <Fact>
    Public Sub OutgoingMailIsNumberedAfterTheGreatestSingleLetterAndCountedPerYear()
        Assert.Equal("1", MailOutBO.GetNextMailNumber(_manProcId))
        NewMailOut("7", New Date(2023, 12, 30))
        NewMailOut("12/АУ", New Date(2024, 2, 1))
        NewMailOut("40", New Date(2024, 3, 1), isList:=True)

        Assert.Equal("13", MailOutBO.GetNextMailNumber(_manProcId))
        Assert.Equal(13L, MailOutBO.GetNextMailNumberSimply(_manProcId))
        Assert.Equal(3L, MailOutBO.GetCountMail(_manProcId))
        Dim in2024 = New SimpleTimeProviderAt(New Date(2024, 6, 1))
        Assert.Equal(2L, MailOutBO.GetCountMailInYear(_manProcId, in2024))
    End Sub

    <Fact>
    Public Sub OutgoingMailGoesIntoANumberedRegisterAndOutAgain()
        Dim first = NewMailOut("1", Date.Today)
        Dim second = NewMailOut("2", Date.Today)
        Dim ds As New MailRegistryDS()
        Dim registry = MailRegistryBO.NewMailRegistryRow(ds)
        registry.manproc_id = _manProcId
        registry.registry_number = CInt(MailRegistryBO.GetNextRegistryNumber(_manProcId))
        registry.mail_count = 2
        ds.MailRegistry.AddMailRegistryRow(registry)
        Dim registryId = MailRegistryBO.Create(ds)
        MailOutBO.AddMailOutMailRegistry(registryId, first)
        MailOutBO.AddMailOutMailRegistry(registryId, second)

        Assert.Equal(2L, MailRegistryBO.GetNextRegistryNumber(_manProcId))
        Dim letters = MailOutBO.GetMailByMailRegistryID(_manProcId, registryId)
        Assert.Equal(2, letters.MailOut.Count)
        letters.MailOut.Single(Function(r) r.mail_id = first).Delete()
        MailOutBO.RemoveFromMailRegistry(letters, _manProcId, registryId)
        MailRegistryBO.UpdateMailCountByRegistryId(_manProcId, registryId, MailRegistryBO.GetMailCountByRegistryId(_manProcId, registryId) - 1)

        Assert.Equal({second}, MailOutBO.GetMailByMailRegistryID(_manProcId, registryId).MailOut.Select(Function(r) r.mail_id))
        Assert.Single(MailOutBO.GetById(first).MailOut)
        Assert.Equal(1, MailRegistryBO.GetMailCountByRegistryId(_manProcId, registryId))
    End Sub

    <Fact>
    Public Sub AnAnsweredRequestLeavesTheListsOfLettersWithoutReplyAndShowsInTheRegister()
        Dim request = NewMailOut("5", New Date(2024, 3, 1))
        Dim other = NewMailOut("6", New Date(2024, 3, 2))
        Dim incoming As New MailDS()
        Dim answer = MailInBO.NewMailInRow(incoming)
        answer.manproc_id = _manProcId
        answer.mail_number = MailInBO.GetNextMailInNumber(_manProcId)
        answer.receipt_date = New Date(2024, 3, 20)
        answer.sender = "ФНС"
        answer.reply_id = request
        incoming.MailIn.AddMailInRow(answer)
        MailInBO.Create(incoming)
        Dim out = MailOutBO.GetById(request)
        out.MailOut(0).reply_id = answer.mail_id
        out.MailOut(0).document_name = "Запрос"
        out.MailOut(0).type_request = 3
        MailOutBO.Update(out)

        Assert.Equal({other}, MailOutBO.GetWithoutReplyByManProcIdAndSendDate(_manProcId, New Date(2024, 1, 1)).MailOut.Select(Function(r) r.mail_id))
        Assert.Equal(2, MailOutBO.GetWithoutReplyByManProcIdAndMailId(_manProcId, request).MailOut.Count)
        Dim register = MailInBO.GetByFilter(_manProcId, " WHERE MailIn.sender LIKE @fsender01", New ArrayList From {New SqlParameter("@fsender01", "Ф%")})
        MailInBO.SetReplyForMailIn(_manProcId, register)
        Assert.Equal("№ 5. Запрос от " & New Date(2024, 3, 1).ToShortDateString(), register.MailIn.Single()._reply)
        Dim reply = MailInBO.GetWithReplyWithRequestType(_manProcId).Single()
        Assert.Equal({"Запрос", "3", "ФНС"}, {reply.Title, reply.RequestType.ToString(), reply.Sender})

        MailInBO.ClearReplyByMailOutId(_manProcId, request)
        Assert.Empty(MailInBO.GetByManProcIdAndReplyId(_manProcId, request).MailIn)
    End Sub

    <Fact>
    Public Sub AgreementsOrdersAndOtherDocumentsAreNumberedEachInTheirKind()
        For Each number In {"1", "2"}
            Dim ds As New MailOrderDS()
            Dim order = MailOrderBO.NewMailOrderRow(ds)
            order.manproc_id = _manProcId
            order.mail_number = number
            ds.MailOrder.AddMailOrderRow(order)
            MailOrderBO.Create(ds)
        Next
        Assert.Equal(3L, MailOrderBO.GetNextMailNumber(_manProcId))
        Assert.Equal(1L, MailOtherBO.GetNextMailNumber(_manProcId))
        Assert.Equal(1L, MailAgreementBO.GetNextMailNumber(_manProcId))
        Assert.Equal(2, MailOtherBO.GetAll(_manProcId, DBCommon.MailTypeEnum.MailOrder).MailOther.Count)
        Assert.Empty(MailAgreementBO.GetByFilter(_manProcId, "", New ArrayList()).MailAgreement)
    End Sub

    Private Function NewAccount(name As String, group As AccountBO.AccountGroups, startBalance As Decimal) As Guid
        Dim ds As New AccountDS()
        Dim account = AccountBO.NewAccountRow(ds)
        account.manproc_id = _manProcId
        account.account_name = name
        account.account_group = group
        ds.Account.AddAccountRow(account)
        Return AccountBO.Create(ds, startBalance)
    End Function

    Private Shared Sub AddOperation(accountId As Guid, type As DBCommon.AccountingTypeEnum, amount As Decimal, paid As Date, confirmed As Boolean, Optional mergeId As Guid? = Nothing)
        Dim ds As New AccountDS()
        Dim row = AccountTransactionBO.NewAccountTransactionRow(ds)
        row.account_id = accountId
        row.transaction_type = type
        row.amount = amount
        row.payment_date = paid
        row.outcome_is_confirmed = confirmed
        If mergeId.HasValue Then row.merge_id = mergeId.Value
        ds.AccountTransaction.AddAccountTransactionRow(row)
        AccountTransactionBO.Update(ds)
    End Sub

    <Fact>
    Public Sub AnAccountsBalanceCountsItsIncomesAndOnlyItsConfirmedExpensesAndTransfers()
        Dim main = NewAccount("Основной", AccountBO.AccountGroups.Main, 100D)
        Dim deposits = NewAccount("Задатки", AccountBO.AccountGroups.Claims, 0D)
        AddOperation(main, DBCommon.AccountingTypeEnum.Income, 1000D, New Date(2024, 1, 10), False)
        AddOperation(main, DBCommon.AccountingTypeEnum.Outcome, -300D, New Date(2024, 1, 20), True)
        AddOperation(main, DBCommon.AccountingTypeEnum.Outcome, -50D, New Date(2024, 1, 21), False)
        Dim merge = Guid.NewGuid()
        AddOperation(deposits, DBCommon.AccountingTypeEnum.Transfer, -200D, New Date(2024, 2, 1), True, merge)
        AddOperation(main, DBCommon.AccountingTypeEnum.Transfer, 200D, New Date(2024, 2, 1), True, merge)

        Assert.Equal(1000D, AccountBO.CalculateRestAmount(main, Date.MaxValue.Date))
        Assert.Equal(700D, AccountBO.CalculateRestAmount(main, New Date(2024, 1, 31))) ' the opening balance is dated the day the account was made
        Dim view = AccountTransactionBO.GetAll(_manProcId, main, True).AccountingAll
        Assert.Equal(1000D, view(0).balance)
        Assert.Equal(100D, view.Where(Function(r) r.op = "Начальное сальдо").Sum(Function(r) r.amount)) ' the accounting view's opening figure
        Assert.Equal(4, AccountTransactionBO.GetAll(_manProcId, main, False).AccountingAll.Count)
        Assert.Equal(800D, AccountTransactionBO.GetAll(_manProcId, Guid.Empty, True).AccountingAll(0).balance)
        Assert.Equal("Остаток", AccountTransactionBO.GetBalanceGridTableData(_manProcId).BalanceGridData(2).balance_name)
        Dim transfer = AccountTransactionBO.GetById(AccountTransactionBO.GetByAccountId(deposits).AccountTransaction.Single(Function(r) r.transaction_type = 3).transaction_id)
        Assert.Equal({-200D, 200D}, transfer.AccountTransaction.Select(Function(r) r.amount))
        Assert.Equal(300D, New AccountTransactionBO.OutcomeCalculator(_manProcId).CalcTotalAtDate(New Date(2024, 12, 31), Nothing))
    End Sub

    Private Function NewMeeting(type As AssemblyType, held As Date, done As Boolean) As Guid
        Dim ds As New AssemblyDS()
        Dim row = AssemblyBO.NewAssemblyDatesRow(ds)
        row.manproc_id = _manProcId
        row.type = type
        row.assembly_date = held
        row.done = done
        row.incomplete = Not done
        ds.Assembly.AddAssemblyRow(row)
        Return AssemblyBO.Create(ds).assembly_id
    End Function

    <Fact>
    Public Sub AMeetingIsTheCurrentOfItsKindAndTheEarliestHeldCreditorsMeetingIsTheFirst()
        Dim managerId = Guid.NewGuid(), procedureId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedingsNew), deptorId = Guid.NewGuid()
        SchemaDatabase.Execute("INSERT INTO ManagerProcedure (manproc_id, manager_id, procedure_id, deptor_id) VALUES (@p0, @p1, @p2, @p3)", _manProcId, managerId, procedureId, deptorId)
        Dim failed = NewMeeting(AssemblyType.Creditors, New Date(2024, 1, 10), False)
        Dim held = NewMeeting(AssemblyType.Creditors, New Date(2024, 2, 10), True)
        Dim session = NewMeeting(AssemblyType.Committee, New Date(2024, 3, 1), True)
        ManagerProcedureBO.SetCurrentAssemblyIdByType(managerId, procedureId, deptorId, session, AssemblyType.Committee)
        ManagerProcedureBO.SetCurrentAssemblyIdByType(managerId, procedureId, deptorId, held, AssemblyType.Creditors)

        Assert.Equal(session, AssemblyBO.GetCurrentAssemblyID(_manProcId, AssemblyType.Committee))
        Assert.Equal(held, AssemblyBO.GetCurrentAssemblyWithoutType(_manProcId).assembly_id)
        Assert.Equal(AssemblyType.Committee, AssemblyBO.GetAssemblyType(session))
        Assert.Equal(held, AssemblyBO.GetFirstDoneAssembly(_manProcId, AssemblyType.Creditors).Assembly.Single().assembly_id)
        Assert.Equal(failed, AssemblyBO.GetFirstDoneOrIncompleteAssembly(_manProcId, AssemblyType.Creditors).Assembly.Single().assembly_id)
        AssemblyBO.UpdateIsFirstMeeting(_manProcId)
        Assert.Equal({failed}, AssemblyBO.GetAssembliesByManProcID(_manProcId).Assembly.Where(Function(a) a.is_first_assembly).Select(Function(a) a.assembly_id))
        Assert.True(AssemblyBO.Delete(AssemblyBO.GetByID(session).Assembly(0), True))
        Assert.Equal(Guid.Empty, AssemblyBO.GetCurrentAssemblyID(_manProcId, AssemblyType.Committee))
    End Sub

    Private Shared Sub AddClaim(manProcId As Guid, contactId As Guid, queue As Integer, sum As Decimal, Optional canVote As Boolean = True)
        Dim registryId = Guid.NewGuid()
        SchemaDatabase.Execute("INSERT INTO CreditorRegistry (registry_id, manproc_id, contact_id, queue, part) VALUES (@p0, @p1, @p2, @p3, 1)", registryId, manProcId, contactId, queue)
        SchemaDatabase.Execute("INSERT INTO CreditorClaim (claim_id, registry_id, claim_sum, canvote) VALUES (@p0, @p1, @p2, @p3)", Guid.NewGuid(), registryId, sum, canVote)
    End Sub

    <Fact>
    Public Sub ARegistryRowCarriesItsCreditorsInnAndAddress()
        Dim contactId = Guid.NewGuid()
        SchemaDatabase.Execute("INSERT INTO Contact (contact_id, inn, post_index, region1, city, a_address) VALUES (@p0, '7707083893', '117997', 'Москва', 'Москва', 'ул. Вавилова, 19')", contactId)
        Dim registryId = Guid.NewGuid()
        SchemaDatabase.Execute("INSERT INTO CreditorRegistry (registry_id, manproc_id, contact_id, queue, part) VALUES (@p0, @p1, @p2, 3, 1)", registryId, _manProcId, contactId)
        Dim ds As New CreditorRegistryDS()
        CreditorRegistryBO.GetById(registryId, ds)
        Dim row = ds.CreditorRegistry.Single()
        Assert.Equal("7707083893", row._inn)
        Assert.Equal("117997, Москва, Москва, ул. Вавилова, 19", String.Join(", ", row._post_index, row._region1, row._city, row._a_address))
    End Sub

    <Fact>
    Public Sub ACreditorVotesWithItsShareOfTheRegistrysVotingClaims()
        SchemaDatabase.Execute("INSERT INTO ManagerProcedure (manproc_id, manager_id, procedure_id, deptor_id) VALUES (@p0, @p1, @p2, @p3)", _manProcId, Guid.NewGuid(), Guid.NewGuid(), Guid.NewGuid())
        Dim bank = Guid.NewGuid(), supplier = Guid.NewGuid(), assemblyId = Guid.NewGuid()
        AddClaim(_manProcId, bank, 3, 750D)
        AddClaim(_manProcId, supplier, 3, 200D)
        AddClaim(_manProcId, supplier, 3, 1000D, canVote:=False)
        AddClaim(_manProcId, supplier, 4, 500D)
        AddClaim(_manProcId, supplier, 2, 50D)
        AddClaim(Guid.NewGuid(), supplier, 3, 9000D)

        Assert.Equal(250D, AssemblyBO.GetReprSumma(_manProcId, assemblyId, supplier))
        Dim args As New RegistryTotalsArgs(_manProcId, Nothing)
        Assert.Equal(0.25D, AssemblyRepresentativeBO.GetReprPercent(args, assemblyId, supplier))
        Assert.Equal(0D, AssemblyRepresentativeBO.GetReprPercent(New RegistryTotalsArgs(Guid.NewGuid(), Nothing), assemblyId, supplier))
    End Sub

    <Fact>
    Public Sub AnAgendaQuestionGoesOnTheBallotDocumentOfItsKind()
        Dim userBallot = Guid.NewGuid()
        Dim simple As New AssemblyBO.AgendaItem() With {.Title = "Отчёт", .BulletinType = Domain.CreditorMeetings.Agenda.BulletinTypes.Bulletin1}
        Dim own As New AssemblyBO.AgendaItem() With {.Title = "Иное", .BulletinType = Domain.CreditorMeetings.Agenda.BulletinTypes.BulletinUser, .IdBulletinUser = userBallot}
        Dim agenda = {simple, own}

        Assert.Equal({own}, DBCommon.GetListAgendaByDocID(agenda, userBallot).Cast(Of AssemblyBO.AgendaItem)())
        Dim simpleBallot = DBCommon.GetDocumentIdByBylletin(simple.BulletinType, Guid.Empty)
        Assert.Equal({simple}, DBCommon.GetListAgendaByDocID(agenda, simpleBallot).Cast(Of AssemblyBO.AgendaItem)())
        Assert.Equal("Бюллетень №1 (простой)", DBCommon.BulletinName(simple.BulletinType, Guid.Empty))
        Assert.Empty(DBCommon.GetListAgendaByDocID(New AssemblyBO.AgendaItem() {}, userBallot))
    End Sub

    <Fact>
    Public Sub ACourtActIsFoundByItsDayAndItsFileUnderTheFileStoreRoot()
        Dim info As New GARTARO.Domain.CourtDocInfo() With {.ManprocId = _manProcId, .Name = "Решение", .PublishDate = New Date(2024, 5, 6, 14, 0, 0), .FilePath = "acts\решение.pdf", .InFileStorage = True}
        Dim id = CourtDocumentsBO.Create(info)

        Dim found = CourtDocumentsBO.GetCourtDocByDateAndManProcId(New Date(2024, 5, 6), _manProcId)
        Assert.Equal(id, found.ID)
        Assert.Null(CourtDocumentsBO.GetCourtDocByDateAndManProcId(New Date(2024, 5, 7), _manProcId))
        Assert.Equal(Path.Combine(Common.Settings.Instance.AFMRoot, "acts\решение.pdf"), CourtDocumentsBO.GetCourtDocFullPath(found))
        found.FilePath = Path.Combine(Path.GetTempPath(), "a.pdf")
        CourtDocumentsBO.UpdateCourtDocById(found)
        Assert.Equal(found.FilePath, CourtDocumentsBO.GetCourtDocList(_manProcId, True).Single().FilePath)
    End Sub

    <Fact>
    Public Sub AProceduresEstateListsTheSystemGroupsItsOwnGroupsAndTheirItemsByNumber()
        Dim buildings = DBCommon.GetGuid(DBCommon.SystemItemGroups.Buildings)
        Dim groups As New ItemGroupDS()
        Dim offices = ItemGroupBO.NewItemGroupRow(groups)
        offices.name = "Офисы"
        offices.manproc_id = _manProcId
        offices.parent_group_id = buildings
        groups.ItemGroup.AddItemGroupRow(offices)
        Dim elsewhere = ItemGroupBO.NewItemGroupRow(groups)
        elsewhere.name = "Склады"
        elsewhere.manproc_id = Guid.NewGuid()
        groups.ItemGroup.AddItemGroupRow(elsewhere)
        ItemGroupBO.Create(groups)

        Dim listed = ItemGroupBO.GetList(_manProcId).ItemGroup
        Assert.Contains(listed, Function(g) g.group_id = buildings)
        Assert.Contains(listed, Function(g) g.group_id = offices.group_id)
        Assert.DoesNotContain(listed, Function(g) g.group_id = elsewhere.group_id OrElse g.is_personal_property_group)
        Assert.Equal({offices.group_id}, ItemGroupBO.GetSubGroup(_manProcId, buildings).ItemGroup.Select(Function(g) g.group_id))
        Assert.True(ItemGroupBO.Exists(_manProcId, "офисы"))

        For Each name In {"Здание А", "Здание Б"}
            Dim items As New ItemListDS()
            Dim item = ItemListBO.NewItemListRow(items)
            item.manproc_id = _manProcId
            item.group_id = offices.group_id
            item.name = name
            item.item_number = ItemListBO.GetLastNumber(_manProcId) + 1
            item.price_balance = 500D
            items.ItemList.AddItemListRow(item)
            ItemListBO.Create(items)
        Next
        Dim inGroup = ItemListBO.GetByGroup(_manProcId, offices.group_id).ItemList
        Assert.Equal({1, 2}, inGroup.Select(Function(r) r.item_number))
        Assert.Equal("Офисы", inGroup(0).g_name)
        Assert.Equal(1000D, ItemListBO.GetBalancePrice(_manProcId))
        Assert.Equal(CInt(GARTARO.Domain.BiddingItemCategories.Immovable), ItemListBO.GetBiddingCategoryByGroup(offices))
    End Sub

    <Fact>
    Public Sub TheEstateTotalsEachGroupWithTheGroupsBelowItApartForWhatItIncludesAndExcludes()
        Dim buildings = DBCommon.GetGuid(DBCommon.SystemItemGroups.Buildings)
        Dim groups As New ItemGroupDS()
        Dim offices = ItemGroupBO.NewItemGroupRow(groups)
        offices.name = "Офисы"
        offices.manproc_id = _manProcId
        offices.parent_group_id = buildings
        groups.ItemGroup.AddItemGroupRow(offices)
        ItemGroupBO.Create(groups)
        For Each item In {(offices.group_id, 500.0, 700.0, False, False, False), (offices.group_id, 200.0, 0.0, True, False, False),
                          (buildings, 100.0, 120.0, False, True, False), (buildings, 50.0, 60.0, False, False, True)}
            Dim items As New ItemListDS()
            Dim row = ItemListBO.NewItemListRow(items)
            row.manproc_id = _manProcId
            row.group_id = item.Item1
            row.name = "Объект"
            row.quantity = 1
            row.price_balance = item.Item2
            row.price_estimation = item.Item3
            row.item_exclude = item.Item4
            row.item_sold = item.Item5
            If item.Item5 Then row.price_sold = 150
            row.item_deposit = item.Item6
            items.ItemList.AddItemListRow(row)
            ItemListBO.Create(items)
        Next
        Dim list = ItemListBO.GetList(_manProcId)

        Dim top = AssetsTotals.CalculateGroupKm(_manProcId, list, True).Cast(Of AssetsTotals)().Single(Function(t) t.grpId = buildings)
        Assert.Equal({3, 1}, {top.ItogCountInc, top.ItogCountExc})
        Assert.Equal({650.0, 200.0, 880.0, 150.0, 910.0}, {top.ItogBalancedInc, top.ItogBalancedExc, top.ItogEstimatedInc, top.ItogSoldInc, top.ItogoMarketPlaceInc})
        Dim sub1 = top.SubGroup.Single()
        Assert.Equal({"Офисы", "500", "200"}, {sub1.grpName, CStr(sub1.ItogBalancedInc), CStr(sub1.ItogBalancedExc)})
        Assert.Equal(650.0, AssetsTotals.ExtrafloatingAssets(AssetsTotals.CalculateGroupKm(_manProcId, list)).ItogBalancedInc)
        Assert.Equal(50.0, AssetsTotals.CreateDepositTotals(list).ItogBalancedInc)
    End Sub

    <Fact>
    Public Sub AnActionOfThePlanIsDatedByItsRuleAndItsTaskDoneMarksItDone()
        Dim procedureType = DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedingsNew)
        SchemaDatabase.Execute("INSERT INTO ManagerProcedure (manproc_id, manager_id, procedure_id, deptor_id, procedure_start) VALUES (@p0, @p1, @p2, @p3, '2024-01-10')",
                               _manProcId, Guid.NewGuid(), procedureType, Guid.NewGuid())
        Dim actions As New ActionDS()
        Dim action = ActionBO.NewContactRow(actions)
        action.procedure_id = procedureType
        action.name = "Опубликовать сообщение"
        action.deadline = 1
        action.from_date = "procedure_start"
        action.skip_days = 5
        action.preposition_of_time = "Через"
        actions.Action.AddActionRow(action)
        ActionBO.Create(actions)
        Dim procedure = ManagerProcedureBO.GetByManProcId(_manProcId).ManagerProcedure(0)
        Dim user As New GARTARO.Domain.User() With {.Id = Guid.NewGuid(), .Login = "manager"}

        AppointmentBO.CreateAppointmentsByManProc(procedure, ActionBO.GetByProcedureId(procedureType), user)
        ManagerProcedureBO.RecreateActionForAllProcedures()

        Dim task = AppointmentBO.DSToList(AppointmentBO.GetAppoinmentsByManProcID(_manProcId)).Single()
        Assert.Equal(New Date(2024, 1, 15), task.AppointmentDate)
        Assert.Equal(action.action_id, task.RefID)
        Assert.Equal(New Date(2024, 1, 15), ActionStatusBO.GetByID(_manProcId, action.action_id).ActionStatus.Single().planned_date)
        task.Done = True
        AppointmentBO.UpdateAppointment(task)
        AppointmentBO.UpdateActionByAppointment(task)
        Assert.True(ActionStatusBO.GetByID(_manProcId, action.action_id).ActionStatus.Single().done_action)
        AppointmentBO.DeleteByActionID(_manProcId, action.action_id)
        Assert.Empty(AppointmentBO.GetAppointmentsForDate(New Date(2024, 1, 15)))
    End Sub

    <Fact>
    Public Sub AFinancialAnalysisHasABalanceOnEachDateOfItsPeriodsAndACopyTakesThemAlong()
        Dim ds As New FinanalizDS()
        Dim analysis = BO.FA.FinanalizBO.NewFinanalizRow(ds)
        analysis.manproc_id = _manProcId
        analysis.name = "Финанализ №1"
        analysis.active = True
        ds.Finanaliz.AddFinanalizRow(analysis)
        Dim id = BO.FA.FinanalizBO.Create(ds, New ArrayList From {New Date(2023, 1, 1), New Date(2023, 7, 1), New Date(2024, 1, 1)}, False)

        Dim data = BO.FA.FinanalizDataBO.GetList(id)
        Assert.Equal({New Date(2023, 1, 1), New Date(2023, 7, 1), New Date(2024, 1, 1)}, data.FinanalizDataNb.Select(Function(r) r.date_pick))
        data.FinanalizDataNb(0).b1600 = 100
        data.FinanalizDataNb(2).b1600 = 300
        BO.FA.FinanalizDataBO.InterpolateRowData(data, 1)
        BO.FA.FinanalizDataBO.Update(data)
        Assert.Equal(199.18, BO.FA.FinanalizDataBO.GetList(id).FinanalizDataNb(1).b1600)
        Assert.Equal(300.0, BO.FA.FinanalizDataBO.GetLast(_manProcId).FinanalizDataNb.Single().b1600)

        Dim copy = BO.FA.FinanalizBO.Clone(id, "Копия", Guid.NewGuid())
        Assert.Equal(3, BO.FA.FinanalizDataBO.GetList(copy).FinanalizDataNb.Count)
        Assert.Equal(2L, BO.FA.FinanalizBO.GetCount(id))
        Assert.Equal({id}, BO.FA.FinanalizBO.GetList(_manProcId).Finanaliz.Where(Function(f) f.active).Select(Function(f) f.finanaliz_id))
    End Sub

    <Fact>
    Public Sub AComingMeetingGivesItsUserOneMessageWhichIsReadAndDeleted()
        SchemaDatabase.Execute("INSERT INTO ManagerProcedure (manproc_id, manager_id, procedure_id, deptor_id) VALUES (@p0, @p1, @p2, @p3)",
                               _manProcId, Guid.NewGuid(), DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedingsNew), Guid.NewGuid())
        Dim soon = NewMeeting(AssemblyType.Creditors, New Date(2024, 3, 5), False)
        NewMeeting(AssemblyType.Creditors, New Date(2024, 4, 30), False)
        Dim userId = Guid.NewGuid()
        Dim procedures = ManagerProcedureBO.GetByManProcId(_manProcId)

        MessageBO.CheckNewAssembly(procedures, New DeptorDS(), userId, 7, False, DB.g_Connection, New Date(2024, 3, 1))
        MessageBO.CheckNewAssembly(procedures, New DeptorDS(), userId, 7, False, DB.g_Connection, New Date(2024, 3, 2))

        Dim messages = MessageBO.GetAll(userId).Messages
        Assert.Equal({soon}, messages.Select(Function(m) m.object_id))
        MessageBO.SetReaded(messages.ToArray())
        Assert.True(MessageBO.GetAll(userId).Messages.Single().is_readed)
        MessageBO.SetDeletedMessageById(messages(0).message_id)
        Assert.Empty(MessageBO.GetAll(userId).Messages)
    End Sub

    <Fact>
    Public Sub AFailedTradeLoadedFromEfrsbGivesTheUserOneMessageAndOtherTradeResultsNone()
        Dim debtorId = Guid.NewGuid()
        SchemaDatabase.Execute("INSERT INTO ManagerProcedure (manproc_id, manager_id, procedure_id, deptor_id) VALUES (@p0, @p1, @p2, @p3)",
                               _manProcId, Guid.NewGuid(), DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedingsNew), debtorId)
        Dim failed = Guid.NewGuid()
        For Each message In {(failed, "Торги признаны несостоявшимися"), (Guid.NewGuid(), "Победитель торгов определён")}
            ElrolorMessagesBO.AddMessage(debtorId, New OBVEVO.Domain.Efrsb.FedresursMessageRecord() With {
                .MessageGuid = message.Item1.ToString(), .MessageType = "TradeResult", .Body = message.Item2, .PublishDate = New Date(2024, 3, 5), .MessageNumber = "1"})
        Next
        Assert.Equal(2, ElrolorMessagesBO.GetAllElrolorMessagesByDebtorId(debtorId).Count)
        Dim userId = Guid.NewGuid()

        For Each since In {New Date(2024, 3, 1), New Date(2024, 3, 2)}
            MessageBO.CheckNewMessageInvalidDeal(ManagerProcedureBO.GetByManProcId(_manProcId), New DeptorDS(), userId, DB.g_Connection, since)
        Next

        Assert.Equal({failed}, MessageBO.GetAll(userId).Messages.Select(Function(m) m.object_id))
    End Sub

    ''' <summary>A clock that stands at one moment.</summary>
    Private Class SimpleTimeProviderAt
        Implements ITimeProvider
        Private ReadOnly _now As Date
        Public Sub New(now As Date)
            _now = now
        End Sub
        Public ReadOnly Property Now As Date Implements ITimeProvider.Now
            Get
                Return _now
            End Get
        End Property
    End Class

End Class
