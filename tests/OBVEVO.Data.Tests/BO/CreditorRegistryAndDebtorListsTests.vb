Imports OBVEVO.Data
Imports OBVEVO.Data.BO

''' <summary>
''' The creditors' registry and the debtor's lists through their BOs, against a database made
''' from the schema.
''' </summary>
Public Class CreditorRegistryAndDebtorListsTests
    Implements IDisposable

    Private ReadOnly _database As New SchemaDatabase()
    Private ReadOnly _manProcId As Guid = Guid.NewGuid()
    Private ReadOnly _deptorId As Guid = Guid.NewGuid()

    Public Sub New()
        SchemaDatabase.Execute("INSERT INTO Deptor (deptor_id, name, category) VALUES (@p0, 'ООО ""Ромашка""', 'Юридическое лицо')", _deptorId)
        SchemaDatabase.Execute("INSERT INTO ManagerProcedure (manproc_id, manager_id, procedure_id, deptor_id, closed) VALUES (@p0, @p1, @p2, @p3, false)",
            _manProcId, Guid.NewGuid(), DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedingsNew), _deptorId)
    End Sub

    ''' <summary>A creditor entry in a queue and part with one claim, saved together as the registry import does.</summary>
    Private Function AddClaim(name As String, queue As Byte, part As Byte, sum As Decimal, dateIn As Date, Optional groupId As Guid = Nothing) As CreditorRegistryDS.CreditorClaimRow
        Dim ds As New CreditorRegistryDS()
        Dim entry = CreditorRegistryBO.NewCreditorRegistryRow(ds)
        entry.manproc_id = _manProcId
        entry.queue = queue
        entry.part = part
        entry.name = name
        entry.creditor_no = CreditorRegistryBO.GetNextCreditorNumber(_manProcId)
        entry.number_line = CreditorRegistryBO.GetNextNumberLine(_manProcId, queue, part)
        ds.CreditorRegistry.AddCreditorRegistryRow(entry)
        Dim claim = CreditorClaimBO.NewCreditorClaimRow(ds)
        claim.registry_id = entry.registry_id
        claim.claim_sum = sum
        claim.include = True
        claim.date_in = dateIn
        If groupId <> Guid.Empty Then claim.claim_group_id = groupId
        ds.CreditorClaim.AddCreditorClaimRow(claim)
        CreditorClaimBO.Create(ds, "")
        Return CreditorClaimBO.GetById(claim.claim_id)
    End Function

    Private Sub AddRepayment(claimId As Guid, sum As Decimal, paid As Date)
        Dim ds As New CreditorRegistryDS()
        Dim history = CreditorClaimHistoryBO.NewCreditorClaimHistoryRow(ds)
        history.claim_id = claimId
        history.sum_paid = sum
        history.date_paid = paid
        history.date_in = paid
        ds.CreditorClaimHistory.AddCreditorClaimHistoryRow(history)
        CreditorClaimHistoryBO.Create(ds)
    End Sub

    <Fact>
    Public Sub QueueTableTotalsTheClaimsInTheRegistryAtTheDateWithWhatWasRepaid()
        Dim day = New Date(2024, 3, 1)
        Dim bank = AddClaim("Банк", 3, 1, 1000D, day)
        AddClaim("Поставщик", 3, 2, 3000D, day)
        Dim group = Guid.NewGuid()
        AddClaim("Сокредитор 1", 3, 2, 500D, day, group)
        AddClaim("Сокредитор 2", 3, 2, 500D, day, group)
        AddClaim("Поздний", 3, 2, 9000D, day.AddMonths(2))
        Dim worker = AddClaim("Работник", 2, 1, 200D, day)
        SchemaDatabase.Execute("UPDATE CreditorClaim SET status = 1 WHERE claim_id = @p0", worker.claim_id)
        AddRepayment(worker.claim_id, 50D, day.AddDays(5))
        AddRepayment(bank.claim_id, 250D, day.AddDays(10))

        Dim args As New RegistryTotalsArgs(_manProcId, Nothing)
        Dim table = RegistryFacade.GetQueueTable(args, day.AddMonths(1), False, _deptorId)

        Dim third = table.Single(Function(q) q.Number = 3 AndAlso q.Include = 0)
        Assert.Equal(4500.0, third.Sum)
        Assert.Equal(250.0, third.Cancel)
        Assert.Equal(5.56, third.Percent)
        Assert.Equal({1000.0, 3500.0, 0.0, 0.0}, third.Parts.Select(Function(p) p.Sum))
        Assert.Equal(25.0, table.Single(Function(q) q.Number = 3 AndAlso q.Include = 1).Percent)
        ' A claim ended for what was repaid counts with the repaid sum, in full.
        Dim second = table.Single(Function(q) q.Number = 2)
        Assert.Equal(50.0, second.Sum)
        Assert.Equal(100.0, second.Claims.Single().Percent)
        Dim subtotal = table.Single(Function(q) q.Name = "Итого:")
        Assert.Equal(4550.0, subtotal.Sum)
        Assert.Equal(300.0, subtotal.Cancel)
        Dim calculator As New RegistryTotalsCalculator(args)
        Assert.Equal(2, calculator.CountInClaims(3, 2, day.AddMonths(1)))
        Assert.Equal(3, calculator.CountCreditors(3, 2, day.AddMonths(1)))
    End Sub

    <Fact>
    Public Sub ExcludedClaimLeavesTheTotalsAndARepaymentEditKeepsOneCurrentVersion()
        Dim day = New Date(2024, 3, 1)
        Dim claim = AddClaim("Банк", 3, 2, 1000D, day)
        AddRepayment(claim.claim_id, 100D, day.AddDays(1))
        Dim ds As New CreditorRegistryDS()
        CreditorClaimHistoryBO.GetListByClaimID(claim.claim_id, Date.MaxValue, ds)
        Dim original As New CreditorRegistryDS()
        CreditorClaimHistoryBO.GetListByClaimID(claim.claim_id, Date.MaxValue, original)
        Dim history = ds.CreditorClaimHistory.Single()
        history.sum_paid = 400D
        CreditorClaimHistoryBO.Update(history, original.CreditorClaimHistory.Single(), True, ds)

        Assert.Equal(400D, CreditorClaimHistoryBO.GetSumPaid(claim.claim_id, Date.MaxValue, claim.root_id, True))
        Dim all As New CreditorRegistryDS()
        CreditorClaimHistoryBO.GetListByClaimID(claim.claim_id, Date.MaxValue, all)
        Assert.Equal(2, all.CreditorClaimHistory.Count)
        Assert.Equal(600D, RegistryTotalsCalculator.GetRestSumByHistoryId(all.CreditorClaimHistory, {claim}, day.AddDays(1), day.AddDays(1), history.hist_id))

        SchemaDatabase.Execute("UPDATE CreditorClaim SET exclude_date = '2024-04-01' WHERE claim_id = @p0", claim.claim_id)
        Dim calculator As New RegistryTotalsCalculator(New RegistryTotalsArgs(_manProcId, Nothing))
        Assert.Equal(1000D, calculator.TotalSumClaim(3, 2, New Date(2024, 3, 15)))
        Assert.Equal(0D, calculator.TotalSumClaim(3, 2, New Date(2024, 4, 15)))
        Assert.Equal(1, calculator.CountExClaims(3, 2, New Date(2024, 4, 15)))
    End Sub

    <Fact>
    Public Sub PledgeShareIsThePledgedSumOverTheClaim()
        Dim claim = AddClaim("Банк", 3, 1, 2000D, New Date(2024, 3, 1))
        Dim ds As New CreditorRegistryDS()
        Dim pawn = CreditorClaimPawnBO.NewCreditorClaimPawnRow(ds)
        pawn.claim_id = claim.claim_id
        pawn.pawn_sum = 500D
        pawn.number_line = CInt(CreditorClaimPawnBO.GetNextNumberLine(claim.claim_id))
        ds.CreditorClaimPawn.AddCreditorClaimPawnRow(pawn)
        CreditorClaimPawnBO.Create(ds)

        Dim pawns = RegistryFacade.GetCreditorClaimPawnListByQueue(New RegistryTotalsArgs(_manProcId, Nothing), New Date(2024, 5, 1), 3)
        Assert.Equal(0.25D, pawns.Single()._percent)
        Assert.Equal(2L, CreditorClaimPawnBO.GetNextNumberLine(claim.claim_id))
    End Sub

    <Fact>
    Public Sub DebtorAccountsComeWithTheirBankAndTheMainOneIsFound()
        Dim bankId = Guid.NewGuid()
        SchemaDatabase.Execute("INSERT INTO Contact (contact_id, lastname, shortname, inn, bank_bik) VALUES (@p0, 'Публичное акционерное общество Банк', 'ПАО Банк', '7707083893', '044525225')", bankId)
        Dim ds As New DeptorAccountDS()
        For Each item In {New With {.Number = "40702810000000000001", .Type = 1L}, New With {.Number = "40702810000000000002", .Type = 3L}}
            Dim row = DeptorAccountBO.NewDeptorAccountRow(ds)
            row.deptor_id = _deptorId
            row.account_contact_id = bankId
            row.account = item.Number
            row.account_type = CInt(item.Type)
            row.open_date = New Date(2024, 1, 10)
            ds.DeptorAccount.AddDeptorAccountRow(row)
        Next
        DeptorAccountBO.Create(ds)

        Dim accounts = DeptorAccountBO.GetByManprocId(_manProcId).DeptorAccount
        Assert.Equal(2, accounts.Count)
        Assert.All(accounts, Sub(a) Assert.Equal("ПАО Банк", a.bank_fullname))
        Assert.Equal("40702810000000000002", DeptorAccountBO.GetByDeptorIdAndAccountType(_deptorId, 3).DeptorAccount.Single().account)
        Assert.True(DeptorAccountBO.HasMainDeptorAccount(_manProcId))
        Assert.Equal("40702810000000000001", accounts.Single(Function(a) a.object_type = DBCommon.AccountOwnerObjectType_Deptor AndAlso a.account_is_main AndAlso a.main_account).account)
        ' A statement can be booked only to an account whose kind has an accounting group in the procedure.
        Assert.Empty(DeptorAccountBO.GetNotClosedWithAppointByAccountGroupAndManprocId(_manProcId).DeptorAccount)
        SchemaDatabase.Execute("INSERT INTO Account (account_id, manproc_id, account_group, account_name) VALUES (@p0, @p1, 1, 'Основной')", Guid.NewGuid(), _manProcId)
        Assert.Equal("40702810000000000001", DeptorAccountBO.GetNotClosedWithAppointByAccountGroupAndManprocId(_manProcId).DeptorAccount.Single().account)

        Dim info = DeptorAccountBO.GetDebtorAccountsInfo(_deptorId).Cast(Of GARTARO.Domain.Debtor.BankAccount.DebtorBankAccount)().First()
        Assert.Equal("044525225", info.Bik)
        Assert.Equal("Открыт", info.BankAccountStatus)
    End Sub

    <Fact>
    Public Sub EfrsbTradeAndMeetingMessagesBecomeTasksOnce()
        For Each body In {"<Message><Number>101</Number><Auction><Date>2027-03-01T10:00:00</Date><TradeSite>ЭТП Альфа</TradeSite></Auction></Message>",
                          "<Message><Number>102</Number><Meeting><MeetingDate>2027-03-05T12:00:00</MeetingDate><MeetingSite>Москва</MeetingSite><MeetingForm>очная</MeetingForm></Meeting></Message>",
                          "<Message><Number>103</Number><Auction><TradeSite>без даты</TradeSite></Auction></Message>"}
            ElrolorMessagesBO.AddMessage(_deptorId, New OBVEVO.Domain.Efrsb.FedresursMessageRecord() With {.Body = body, .PublishDate = Date.Today})
        Next

        Dim trade = ElrolorAppointmentsBO.AddTradeAppointments(_manProcId, _deptorId).Single()
        Assert.Equal(New Date(2027, 3, 1, 11, 0, 0), trade.AppointmentEndDate)
        Assert.Equal("ЭТП Альфа", trade.Address)
        Assert.StartsWith("Торги: ", trade.ShortDescription)
        Dim meeting = ElrolorAppointmentsBO.AddMeetingAppointments(_manProcId, _deptorId).Single()
        Assert.Equal(CInt(GARTARO.Domain.AppointmentType.EfrsbCreditorMeeting), meeting.Type)
        Assert.Empty(ElrolorAppointmentsBO.AddTradeAppointments(_manProcId, _deptorId))
        Assert.Empty(ElrolorAppointmentsBO.AddMeetingAppointments(_manProcId, _deptorId))
        Assert.Equal(2, AppointmentBO.GetAppoinmentsByManProcID(_manProcId).Appointments.Count)
    End Sub

    <Fact>
    Public Sub DebtAnalysisSendsTheDebtsWithoutRequestAndWritesTheAnalysesReceived()
        Dim ds As New DeptorsDebtDS()
        For Each item In {New With {.Name = "ООО Альфа", .Allowed = True}, New With {.Name = "ООО Бета", .Allowed = False}}
            Dim row = DeptorDebtsBO.NewDeptorsDebtRow(ds)
            row.manproc_id = _manProcId
            row.DebitorName = item.Name
            row.allow_send_to_mimelio = item.Allowed
            ds.DeptorsDebt.AddDeptorsDebtRow(row)
            DeptorDebtsBO.Create(ds)
        Next
        Dim analyse As New DebtorDebtAnalyseBO()
        Dim alfa = analyse.GetUnsendedDebtsByManProcId(_manProcId).DeptorsDebt.Single()
        Assert.Equal("ООО Альфа", alfa.DebitorName)
        Assert.Equal(0, analyse.GetMaxRevision())

        Dim analyses As New Dictionary(Of Guid, Interop.Mimelio.DebtorAnalytics.Model.DebtAnalyticData) From {
            {alfa.ID, New Interop.Mimelio.DebtorAnalytics.Model.DebtAnalyticData() With {.Revision = 42, .ShortDescription = "Взыскание возможно", .MimelioPrice = "1500", .MimelioUrl = "http://localhost/a"}},
            {Guid.NewGuid(), New Interop.Mimelio.DebtorAnalytics.Model.DebtAnalyticData() With {.Revision = 43}}}
        Assert.Equal("ООО Альфа", analyse.UpdateDebitorDebtAnalyses(analyses).Single().DebitorName)
        Dim written = DeptorDebtsBO.GetByID(alfa.ID).DeptorsDebt.Single()
        Assert.Equal("Взыскание возможно", written.analyse_data)
        Assert.Equal("1500", written.analyse_price)
        Assert.Equal(42, analyse.GetMaxRevision())
    End Sub

    <Fact>
    Public Sub DebtorDebtsAreNumberedListedAndRepaidByIncome()
        Dim ds As New DeptorsDebtDS()
        For Each item In {New With {.Name = "ООО Альфа", .Sum = 1000.0, .Excluded = False}, New With {.Name = "ООО Бета", .Sum = 500.0, .Excluded = True}}
            Dim row = DeptorDebtsBO.NewDeptorsDebtRow(ds)
            row.manproc_id = _manProcId
            row.DebitorName = item.Name
            row.Summ = item.Sum
            row.item_exclude = item.Excluded
            row.in_report = Not item.Excluded
            row.DebtNumber = DeptorDebtsBO.GetLastNumber(_manProcId) + 1
            ds.DeptorsDebt.AddDeptorsDebtRow(row)
            DeptorDebtsBO.Create(ds)
        Next

        Assert.Equal(2L, DeptorDebtsBO.GetLastNumber(_manProcId))
        Assert.Equal(2, DeptorDebtsBO.GetByManProcId(_manProcId).DeptorsDebt.Count)
        Dim alfa = DeptorDebtsBO.GetDeptors(_manProcId).DeptorsDebt.Single()
        Assert.Equal("ООО Альфа", alfa.DebitorName)
        Assert.Equal(alfa.ID, DeptorDebtsBO.GetFiltered(_manProcId, "in_report").DeptorsDebt.Single().ID)

        Dim income As New AccountDS()
        Dim transaction = income.AccountTransaction.NewAccountTransactionRow()
        transaction.debtor_debt_id = alfa.ID
        DeptorDebtsBO.UpdateDebtorDebtByAccountTransactionRow(transaction, 300D)
        DeptorDebtsBO.UpdateDebtorDebtByAccountTransactionRow(transaction, 200D)
        Dim repaid = DeptorDebtsBO.GetByID(alfa.ID).DeptorsDebt.Single()
        Assert.Equal(500.0, repaid.sum_repaid_debtor)
        Assert.Equal(500.0, DeptorDebtsBO.GetCurrentSumm(repaid))

        DeptorDebtsBO.UpdateAtDMForBiddingByItemId({alfa.ID}, True)
        Dim shown = DeptorDebtsBO.GetDMItemsForBiddingIdsAndStatus(_manProcId)
        Assert.True(shown(alfa.ID))
        Assert.Equal(2, shown.Count)
        Assert.Equal(alfa.ID, DeptorDebtsBO.GetDatamartItemsForBidding(_manProcId).ItemsForBidding.Single().item_id)
    End Sub

    <Fact>
    Public Sub AWorkerIsAPersonContactAndIsDismissedByTheOrderDate()
        Dim ds As New WorkerDS()
        Dim worker = WorkerBO.NewWorkerRow(ds)
        worker.deptor_id = _deptorId
        worker.lastname = "Петров"
        worker.firstname = "Пётр"
        worker.position = "Кладовщик"
        ds.Worker.AddWorkerRow(worker)
        WorkerBO.Create(ds)

        Dim saved = WorkerBO.GetById(worker.worker_id).Worker.Single()
        Assert.Equal("Петров", ContactBO.GetById(saved.contact_id).Contact.Single().lastname)
        Assert.Equal("Петров Пётр", WorkerBO.GetWorkerName(worker.worker_id))
        Assert.Empty(WorkerBO.GetFiredWorkerByDeptorId(_deptorId).Worker)

        WorkerBO.DismissWorkersByDate({worker.worker_id}, New Date(2024, 6, 3))
        Dim fired = WorkerBO.GetFiredWorkerByDeptorId(_deptorId).Worker.Single()
        Assert.Equal(New Date(2024, 6, 3), fired.order_date)
    End Sub

    <Fact>
    Public Sub ACasebookClaimBecomesADraftOfItsCreditorAndIsFoundAgain()
        Dim docId = Guid.NewGuid()
        Dim courtClaim As New GARTARO.Domain.CourtCreditorClaim With {.ManProcId = _manProcId, .CreditorName = "ООО ""Поставщик""", .CreditorINN = "7701234567",
            .CreditorOGRN = "1027700000001", .CasebookDocId = docId, .QueueNumber = 3, .Part = 2, .ClaimSum = 1500D}
        Dim contactId = CaseBookContactBO.CreateContactWithInnOgrn(courtClaim)
        Dim registryId = CaseBookCreditorRegistryBO.CreateRegistryFromCasebookData(courtClaim, contactId)
        Dim courtDoc As New GARTARO.Domain.CourtDocInfo With {.Name = "А40-1/2024", .PublishDate = New Date(2024, 2, 1)}
        Dim claimId = CaseBookCreditorClaimBO.CreateClaim(courtClaim, registryId, courtDoc, "Определение")

        Dim draft = CreditorClaimBO.GetById(claimId)
        Assert.False(draft.include)
        Assert.Equal("Определение от 01.02.2024 А40-1/2024", draft.reason)
        Assert.Equal(claimId, CaseBookCreditorClaimBO.GetClaimByCasebookInfo(docId, registryId, contactId, _manProcId, 1500D).CreditorClaim.Single().claim_id)
        Dim listed = CaseBookCreditorClaimBO.GetClaimsByManProcId(_manProcId).Single()
        Assert.Equal("7701234567", listed.CreditorINN)
        Assert.Equal(CByte(3), listed.QueueNumber)
        Assert.Equal(docId, listed.CasebookDocId)
    End Sub


    <Fact>
    Public Sub RegistryFiltersNameTheQueueAndPartAndNarrowTheClaimsByTheCreditor()
        Dim first = AddClaim("ООО Альфа", 3, 1, 1000D, New Date(2024, 3, 1))
        Dim second = AddClaim("ООО Бета", 3, 1, 2000D, New Date(2024, 3, 1))
        For Each item In {New With {.Claim = first, .Inn = "7700000001"}, New With {.Claim = second, .Inn = "7700000002"}}
            Dim contactId = Guid.NewGuid()
            SchemaDatabase.Execute("INSERT INTO Contact (contact_id, lastname, inn) VALUES (@p0, 'Кредитор', @p1)", contactId, item.Inn)
            SchemaDatabase.Execute("UPDATE CreditorRegistry SET contact_id = @p0 WHERE registry_id = @p1", contactId, item.Claim.registry_id)
        Next

        Dim thirdFirst = FO.RegistryClaimFO.Instance.PredefinedFilters.Cast(Of GARTARO.Filters.Core.NamedCustomDBFilter)().Single(Function(f) f.Name = "Третья очередь (часть 1)")
        Dim queueParams As New BaseFilterParams(thirdFirst)
        Assert.Contains("Registry.filter_queue", queueParams.FilterWhere)
        Assert.Equal({"3", "1"}, queueParams.FilterParams.Cast(Of IDataParameter)().Select(Function(p) p.Value.ToString()).ToArray())
        Assert.True(FO.RegistryClaimFO.IsNoArchiveFilter(FO.RegistryClaimFO.Instance.SecondPredefinedFilters.Cast(Of GARTARO.Filters.Core.NamedCustomDBFilter)().Last()))

        Dim innSpec = FO.RegistryFO.F.Cast(Of GARTARO.Filters.Core.FilterItemSpec)().OfType(Of GARTARO.Filters.Core.SFISpec)().Single(Function(s) s.Title = "ИНН кредитора")
        Dim byInn = FO.FOHelper.Filter(FO.RegistryFO.F, "ИНН", innSpec.CreateField(GARTARO.Filters.Core.CompareStringVariants.Equal, "7700000002", True))
        Dim ds As New CreditorRegistryDS()
        CreditorClaimBO.GetList(_manProcId, 3, 1, ds, False, New BaseFilterParams(byInn))
        Assert.Equal(second.claim_id, ds.CreditorClaim.Single().claim_id)
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        _database.Dispose()
    End Sub
End Class
