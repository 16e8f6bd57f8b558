using System;
using System.Collections.Generic;
using System.Linq;
using Interop.Elrolor.Controller;
using Interop.Elrolor.MessageAdapters;
using Interop.Elrolor.Model.CreditorClaim;
using Newtonsoft.Json.Linq;
using Interop.Elrolor.Model;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using Xunit;

/// <summary>
/// EFRSB message texts built by Elrolor's own message adapter for a procedure made in a fresh
/// database: a citizen in property realization, opened by a decision of a court.
/// </summary>
public class EfrsbMessageTextTests : IDisposable
{
    static readonly Guid Manager = Guid.NewGuid(), Debtor = Guid.NewGuid(), Court = Guid.NewGuid(), ManProc = Guid.NewGuid();
    static readonly Guid PropertyRealization = new Guid("0000000a-0000-0000-0000-000000000000");
    static readonly Guid CourtType = new Guid("00000002-0000-0000-0000-000000000000");
    readonly SchemaDatabase _db = new SchemaDatabase();

    public EfrsbMessageTextTests()
    {
        // the program runs with the Russian culture (dates as dd.MM.yyyy)
        System.Threading.Thread.CurrentThread.CurrentCulture = new System.Globalization.CultureInfo("ru-RU");
        _db.Insert("Manager", ("manager_id", Manager), ("lastname", "Петров"), ("firstname", "Пётр"), ("middlename", "Петрович"),
            ("sex", true), ("inn", "771234567890"), ("snils", "12345678901"), ("c_address", "125009, г. Москва, ул. Тверская, д. 1"),
            ("memberof", "Ассоциация СРО «Содействие»"), ("sro_ogrn", "1025203032150"), ("sro_inn", "5260111600"), ("sro_address", "г. Москва, ул. Садовая, д. 2"));
        _db.Insert("Deptor", ("deptor_id", Debtor), ("name", "Иванова Мария Сергеевна"), ("last_name", "Иванова"), ("first_name", "Мария"),
            ("middle_name", "Сергеевна"), ("sex", false), ("inn", "500100732259"), ("snils", "11223344595"),
            ("date_birth", new DateTime(1980, 5, 17)), ("place_birth", "г. Тула"), ("post_index", "141400"), ("region1", "Московская обл."), ("city", "г. Химки"),
            ("a_address", "ул. Ленина, д. 5"), ("previous_fio_list", "[{\"Lastname\":\"Смирнова\",\"Firstname\":\"Мария\",\"Middlename\":\"Сергеевна\"}]"));
        _db.Insert("Contact", ("contact_id", Court), ("type_id", CourtType), ("lastname", "Арбитражный суд Московской области"),
            ("region1", "г. Москва"), ("city", "Москва"), ("a_address", "пр-т Мира, д. 11"));
        _db.Insert("ManagerProcedure", ("manproc_id", ManProc), ("manager_id", Manager), ("procedure_id", PropertyRealization),
            ("deptor_id", Debtor), ("contact_id", Court), ("verdict_id", "А41-1234/2023"), ("verdict_def_id", "А41-1234/2023"),
            ("procedure_start", new DateTime(2023, 3, 1)), ("beginFoundation", (short)0), ("begin_foundation_court", ""),
            ("appointFoundation", (short)-1), ("appoint_foundation_court", ""),
            ("is_iomanager", false));
        DB.g_Connection = _db.Open();
    }

    public void Dispose()
    {
        DB.g_Connection.Close();
        DB.g_Connection = null;
        _db.Dispose();
    }

    string ProcedureIntroductionText()
    {
        var manProc = ManagerProcedureBO.GetById(Manager, PropertyRealization, Debtor).ManagerProcedure[0];
        var manager = ManagerBO.GetById(Manager).Manager[0];
        var debtor = DeptorBO.GetById(Debtor).Deptor[0];

        return new BaseMessageAdapter(MessageType.ArbitralDecree, manProc, manager, debtor, ArbitralDecreeType.ArbitralDecree1).GetMessageText();
    }

    [Fact]
    public void ProcedureIntroductionNamesTheDebtorTheCourtActAndTheAppointedManager()
    {
        string text = ProcedureIntroductionText();

        Assert.StartsWith("Решением Арбитражного суда Московской области от 01.03.2023 г. по делу № А41-1234/2023", text);
        Assert.Contains("(дата рождения: 17.05.1980 г., место рождения: г. Тула, СНИЛС 112-233-445 95, ИНН 500100732259", text);
        Assert.Contains("ранее имевшая ФИО Смирнова Мария Сергеевна) признана несостоятельной (банкротом)", text);
        // appointed by the same decision: the title in the instrumental case goes on the sentence
        Assert.Contains("Финансовым управляющим утвержден Петров", text);
        Assert.Contains("адрес для направления корреспонденции финансовому управляющему: 125009, г. Москва, ул. Тверская, д. 1", text);
        Assert.Contains("(ОГРН 1025203032150, ИНН 5260111600, адрес: г. Москва, ул. Садовая, д. 2)", text);
    }

    [Fact]
    public void ManagerAppointedByAnActOfItsOwnQuotesThatAct()
    {
        using (var conn = _db.Open())
        using (var cmd = conn.CreateCommand())
        {
            cmd.CommandText = "UPDATE ManagerProcedure SET appointFoundation = 1, assigned_manager_date = @d WHERE manproc_id = @id";
            cmd.Parameters.AddWithValue("d", new DateTime(2023, 4, 10));
            cmd.Parameters.AddWithValue("id", ManProc);
            cmd.ExecuteNonQuery();
        }

        string text = ProcedureIntroductionText();

        Assert.Contains("определением арбитражного суда московской области от 10.04.2023 г. по делу № а41-1234/2023 финансовым управляющим утвержден петров", text.ToLower());
    }

    [Fact]
    public void InclusionClaimsOfACreditorGoOutPerQueueWithDebtSanctionsAndPledgeApart()
    {
        _db.Insert("Commitment", ("commitment_id", Guid.NewGuid()), ("commitment_name", "Кредит"), ("non_voting", false));
        _db.Insert("Commitment", ("commitment_id", Guid.NewGuid()), ("commitment_name", "Неустойка по залогу"), ("non_voting", true));
        var contacts = new ContactDS();
        var creditor = contacts.Contact.NewContactRow();
        creditor.contact_id = Guid.NewGuid();
        creditor.type_id = DBCommon.GetGuid(DBCommon.ContactType.Company);
        creditor.lastname = "ООО «Ромашка»";
        creditor.inn = "7701234567";
        contacts.Contact.AddContactRow(creditor);
        var dateIn = new DateTime(2023, 6, 5);
        var claims = new List<CreditorClaimInfo>
        {
            new CreditorClaimInfo { ContactRow = creditor, DateIn = dateIn, Queue = 3, Part = 0, Sum = 400m, StatedClaimAmount = 450m, OccurrenceReason = "Договор поставки" },
            new CreditorClaimInfo { ContactRow = creditor, DateIn = dateIn, Queue = 3, Part = 3, Sum = 70m, OccurrenceReason = "Договор поставки" },
            new CreditorClaimInfo { ContactRow = creditor, DateIn = dateIn, Queue = 3, Part = 1, Sum = 200m, ObligationType = "Кредит", OccurrenceReason = "Договор залога" },
            new CreditorClaimInfo { ContactRow = creditor, DateIn = dateIn, Queue = 3, Part = 1, Sum = 30m, ObligationType = "Неустойка по залогу" },
            new CreditorClaimInfo { ContactRow = creditor, DateIn = dateIn, Queue = 2, Part = 0, Sum = 90m },
        };

        var records = JArray.Parse(ControllerEFRSB.GetConvertedClaimsForEfrsbMessage(claims));

        Assert.Equal(2, records.Count);
        var third = records.Single(r => (string)r["OrderOfExecutionText"] == "3 очередь");
        Assert.Equal("05.06.2023", (string)third["DateIn"]);
        Assert.Equal("ООО «Ромашка»", (string)third["Creditor"]["name"]);
        Assert.False((bool)third["Creditor"]["isPhysical"]);
        // the pledged claim of a non-voting obligation counts as a sanction, not as debt
        Assert.Equal("600,00", (string)third["PrincipalDebtSum"]);
        Assert.Equal("100,00", (string)third["FinancialSanctionsSum"]);
        Assert.Equal("Частично", (string)third["SecurityCollateralText"]);
        Assert.Equal("230,00", (string)third["ClaimsSecuredCollateralSum"]);
        Assert.Equal("750,00", (string)third["StatedClaimAmountSum"]);
        Assert.Equal("Договор поставки, Договор залога", (string)third["OccurrenceReason"]);
        var second = records.Single(r => (string)r["OrderOfExecutionText"] == "2 очередь");
        Assert.Equal("Нет", (string)second["SecurityCollateralText"]);
        Assert.False((bool)second["IsArrearsWagesSeverancePay"]);
    }

    [Fact]
    public void ReceiptNoticeOfACreditorStatementQuotesItsGroundDocument()
    {
        var manProc = ManagerProcedureBO.GetById(Manager, PropertyRealization, Debtor).ManagerProcedure[0];
        var creditor = new ContactDS().Contact.NewContactRow();
        creditor.type_id = DBCommon.GetGuid(DBCommon.ContactType.Company);
        creditor.lastname = "ООО «Ромашка»";
        creditor.inn = "7701234567";
        creditor.ogrn = "1027700132195";
        var claim = new CreditorClaimInfo { ContactRow = creditor, Sum = 1500m, ReceivingDate = new DateTime(2023, 6, 5),
            OccurrenceReason = "Договор займа.", OccurrenceReasonDocNumber = "15", OccurenceReasonDocDate = new DateTime(2023, 2, 2) };

        string text = new ClaimMessageAdapterForCreditorStatement(manProc, ManagerBO.GetById(Manager).Manager[0], DeptorBO.GetById(Debtor).Deptor[0],
            MessageType.ReceivingCreditorDemand2, claim).GetMessageText();

        Assert.StartsWith("Решением Арбитражного суда Московской области от 01.03.2023 г.", text);
        Assert.Contains("о получении требования кредитора ООО «Ромашка» (ИНН 7701234567, ОГРН 1027700132195) на общую сумму 1", text);
        Assert.Contains("Основание возникновения: Договор займа, № 15 от 02.02.2023. Дата получения требования: 05.06.2023.", text);
    }

    [Fact]
    public void OutOfRegistryPledgedSanctionIsCountedAsSanctionOnly()
    {
        _db.Insert("Commitment", ("commitment_id", Guid.NewGuid()), ("commitment_name", "Неустойка по залогу"), ("non_voting", true));
        var creditor = new ContactDS().Contact.NewContactRow();
        creditor.contact_id = Guid.NewGuid();
        creditor.type_id = DBCommon.GetGuid(DBCommon.ContactType.Company);
        creditor.lastname = "ООО «Ромашка»";
        var claims = new List<CreditorClaimInfo>
        {
            new CreditorClaimInfo { ContactRow = creditor, DateIn = new DateTime(2023, 6, 5), Queue = 42, Part = 1, Sum = 100m, ObligationType = "Неустойка по залогу" },
        };

        var record = JArray.Parse(ControllerEFRSB.GetConvertedClaimsForEfrsbMessage(claims)).Single();

        Assert.Equal("0,00", (string)record["PrincipalDebtSum"]);
        Assert.Equal("100,00", (string)record["FinancialSanctionsSum"]);
    }
}
