using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using System.Windows.Forms;
using GARTARO.Documents.Core;
using GARTARO.Documents.Domain;
using GARTARO.Documents.Implement;
using GARTARO.MonitoringProcedures.CreditorClaim;
using GARTARO.MonitoringProcedures.CreditorClaim.Interfaces;
using GARTARO.MonitoringProcedures.EFRSB.IntroductionOfTheProcedure;
using GARTARO.MonitoringProcedures.EFRSB.IntroductionOfTheProcedure.Controllers;
using GARTARO.MonitoringProcedures.EFRSB.IntroductionOfTheProcedure.Models;
using GARTARO.MonitoringProcedures.Main;
using GARTARO.MonitoringProcedures.Main.DataModels;
using GARTARO.MonitoringProcedures.ProcedureList;
using GARTARO.MonitoringProcedures.KommersantMessages;
using GARTARO.MonitoringProcedures.KommersantMessages.Controllers;
using Kommersant = GARTARO.MonitoringProcedures.KommersantMessages.Models;
using GARTARO.MonitoringProcedures.KommersantMessages.Services;
using GARTARO.MonitoringProcedures.ProcedureList.Controllers;
using GARTARO.NameDeclension.Core;
using GARTARO.NameDeclension.Data;
using GARTARO.MonitoringProcedures.Seed;
using Xunit;

/// <summary>
/// The monitoring window's settings and its tabs' lists, as the page asks for them through each
/// tab's host object, over a database made from the schema.
/// </summary>
public class MonitoringTests : IClassFixture<SchemaDatabase>
{
    readonly SchemaDatabase _db;
    static readonly Guid Manager = Guid.NewGuid(), OtherManager = Guid.NewGuid();
    const int Observation = 5, Competitive = 6, OldObservation = 1;

    public MonitoringTests(SchemaDatabase db)
    {
        _db = db;
        _db.WriteSettings();
    }

    /// <summary>The page's side: every script a tab runs, to read its answers.</summary>
    class Page : IWebScriptExecutor
    {
        readonly BlockingCollection<string> _scripts = new BlockingCollection<string>();
        public void ExecuteVoidScriptAsync(string javascript) => _scripts.Add(javascript);
        public Task<string> ExecuteScriptAsync(string javascript) { _scripts.Add(javascript); return Task.FromResult(string.Empty); }

        public string Answer(string taskId, string outcome = "success")
        {
            while (_scripts.TryTake(out var script, TimeSpan.FromSeconds(30)))
                if (script.Contains("'" + taskId + "'") || script.Contains("\"" + taskId + "\""))
                {
                    Assert.StartsWith("window.externalObj." + outcome, script);
                    return script;
                }
            throw new TimeoutException("no answer for task " + taskId);
        }
    }

    class MainBridge : IMonitoringProceduresBridge
    {
        readonly string _edition;
        public MainBridge(string edition) { _edition = edition; }
        public void OpenManagerProcedureListDoc() { }
        public void OpenDebtorListDoc() { }
        public string GetGartaroEdition() => _edition;
        public Guid GetUserManager() => Manager;
        public bool GetShowClosedProceduresValue() => false;
        public string GetTabsPosition() => "vertical";
        public void SaveTabsPosition(string position) { }
    }

    class ListBridge : IProcedureListBridge
    {
        public Dictionary<int, string> GetRegions() => new Dictionary<int, string>();
        public Guid GetCurrentUserId() => Guid.Empty;
        public bool IsEnterprise() => false;
        public void FixSettingsIfClosedProcedure() { }
    }

    class EfrsbBridge : IBridgeIntroductionOfTheProcedureTab
    {
        public void DoSendStatistic(string json) { }
        public bool DoMessageEfrsb(QueryInfo query, IWin32Window owner = null) => false;
    }

    [Fact]
    public void Outside_Enterprise_the_window_shows_only_the_users_manager_and_Enterprise_all_managers()
    {
        _db.Insert("Manager", ("manager_id", OtherManager), ("lastname", "Сидоров"), ("firstname", "Пётр"));

        var lite = new MonitoringProceduresController(new MainBridge("Lite"), new ITabInfo[0]);
        Assert.Equal(Manager, lite.Settings.FilterByManagerId);
        Assert.Equal(ProceduresCloseTypes.All, lite.Settings.LoadProceduresByClosed);

        var enterprise = new MonitoringProceduresController(new MainBridge("enterprise"), new ITabInfo[0]);
        Assert.Equal(GartaroEditions.Enterprise, enterprise.Settings.GartaroEdition);
        Assert.Null(enterprise.Settings.FilterByManagerId);
        Assert.Contains(enterprise.GetManagers(), m => m.ManagerId == OtherManager && m.Lastname == "Сидоров");
        Assert.Throws<ArgumentException>(() => new MonitoringProceduresController(new MainBridge("Ultimate"), new ITabInfo[0]));
    }

    [Fact]
    public void Procedure_list_tab_filters_by_manager_open_state_and_name_and_leaves_out_old_law_procedures()
    {
        _db.Procedure(Manager, "Альфа-Строй", Competitive);
        _db.Procedure(Manager, "Альфа-Трейд", Observation, closed: true);
        _db.Procedure(Manager, "Альфа-Старый", OldObservation);
        _db.Procedure(OtherManager, "Альфа-Чужой", Competitive);
        _db.Procedure(Manager, "Бета", Observation);

        var page = new Page();
        var tab = new ProcedureListTabExternal(new ProcedureListController(new ListBridge()), "file:///procedurelist.html");
        var settings = new MonitoringProceduresSettings { FilterByManagerId = Manager, LoadProceduresByClosed = ProceduresCloseTypes.OnlyOpen };
        tab.OnTabInit(page, null, settings);

        var answer = page.Answer(tab.GetViewContent(
            "{\"limit\":10,\"offset\":0,\"procedureNameSearch\":\"альфа\",\"sortByProcedureStart\":\"none\",\"sortByNextSessionDate\":\"none\"}"));
        Assert.Contains("Альфа-Строй, КП", answer);
        Assert.Contains("\\\"count\\\":1}", answer);
        Assert.DoesNotContain("Альфа-Трейд", answer);
        Assert.DoesNotContain("Альфа-Старый", answer);
        Assert.DoesNotContain("Альфа-Чужой", answer);
        Assert.DoesNotContain("Бета", answer);
    }

    [Fact]
    public void EFRSB_tab_lists_open_procedures_whose_introduction_is_not_yet_published()
    {
        var published = _db.Procedure(Manager, "Гамма", Observation);
        var unpublished = _db.Procedure(Manager, "Дельта", Observation);
        _db.Procedure(Manager, "Эпсилон", Observation, closed: true);
        _db.Insert("EfrsbDemand", ("id", Guid.NewGuid()), ("manager_procedure_id", published), ("item_type", (short)1),
            ("message_type", (short)1), ("message_arbitral_decree_type", (short)1), ("message_number", "1234567"), ("message_date", new DateTime(2024, 3, 5)));
        _db.Insert("EfrsbDemand", ("id", Guid.NewGuid()), ("manager_procedure_id", unpublished), ("item_type", (short)1),
            ("message_type", (short)1), ("message_arbitral_decree_type", (short)1));

        using (var form = new Form())
        {
            Assert.NotEqual(IntPtr.Zero, form.Handle);
            var page = new Page();
            var tab = new IntroductionOfTheProcedureTabExternal(new EfrsbBridge());
            tab.OnTabInit(page, form, new MonitoringProceduresSettings { FilterByManagerId = Manager, LoadProceduresByClosed = ProceduresCloseTypes.OnlyOpen });

            var answer = page.Answer(tab.GetData("{\"FilterModel\":{\"PublicationFilter\":1,\"limit\":10,\"ProcedureFilter\":\"\"}}"));
            Assert.Contains("Дельта", answer);
            Assert.DoesNotContain("Гамма", answer);
            Assert.DoesNotContain("Эпсилон", answer);
        }
    }

    /// <summary>The host program's side: the case data of the notice and the procedure's system type.</summary>
    class CaseData : ISubmitionMessageProvider
    {
        public SubmitionMessageInfo GetInfoForSubmitionMessage(Guid manProcId) => new SubmitionMessageInfo
        {
            CourtName = "Арбитражный суд города Москвы", ProcedureStart = new DateTime(2024, 3, 1), CaseNumber = "А40-1234/2024",
            DebtorName = "ООО \"Сигма\"", DebtorINN = "7701234567", RegisterAddres = "г. Москва, ул. Тверская, д. 1",
            ManagerName = "Иванов Иван Иванович", ManagerINN = "770100000001", MembershipName = "Ассоциация арбитражных управляющих",
            CorrespondenceAddres = "101000, г. Москва, а/я 1", IsProcedureStartEqualsManagerAssign = true
        };
        public Guid GetSystemProcedureId(Guid procedureTypeId) => procedureTypeId;
    }

    [Fact]
    public void Kommersant_notice_text_is_formulated_for_the_procedure_type_with_blanks_for_missing_data()
    {
        using (var conn = _db.Open())
        {
            var decliner = DeclinerFactory.CreateForString(DeclensionDAOFactory.CreateForPerson(conn));
            var provider = new KommersantMessageProvider(new CaseData(), new SubmitionMessageService(decliner));

            var notice = provider.FormulateDefaultMessage(Guid.NewGuid(), new Guid(Observation, 0, 0, new byte[8]));
            Assert.Contains("по делу № А40-1234/2024 в отношении ООО \"Сигма\" (ИНН 7701234567, г. Москва, ул. Тверская, д. 1) введена процедура наблюдения.", notice);
            Assert.Contains("утвержден Иванов Иван Иванович (ИНН 770100000001, СНИЛС __________)", notice);
            Assert.EndsWith("Судебное заседание по рассмотрению дела о банкротстве не назначено.", notice);
            Assert.Equal(string.Empty, provider.FormulateDefaultMessage(Guid.NewGuid(), new Guid(OldObservation, 0, 0, new byte[8])));
        }
    }

    /// <summary>The host program's side of the Kommersant tab: nothing of it is asked for by the list.</summary>
    class KommersantBridge : IKommersantMessagesBridge
    {
        public void ShowAlert(string message, IWin32Window owner) { }
        public bool ShowDialog(string message, IWin32Window owner) => false;
        public Kommersant.ApplicationKommersantModel GetApplicationInfo(Guid manProcId) => null;
        public string GetProcedurePath(Guid manProcId) => null;
        public string GetRootPath() => null;
        public string OpenFolderDialog(string folderName, IWin32Window owner) => null;
        public bool SaveDocuments(Dictionary<string, string> documents,
            Kommersant.ApplicationGenerationSettings settings,
            List<Kommersant.ApplicationGenerationModel> documentList) => false;
        public void CreateNewMailOut(OBVEVO.Domain.Mails.MailOutInfo newMailOut) { }
        public bool IsManagerHasSign(Guid manProcId) => false;
        public void SendStatisticToDatamart(int statisticSectionNumber) { }
    }

    [Fact]
    public void Kommersant_tab_lists_procedures_whose_notice_is_not_sent_and_a_sent_notice_moves_to_the_sent_list()
    {
        var manager = Guid.NewGuid();
        var sent = _db.Procedure(manager, "Омега", Competitive);
        _db.Procedure(manager, "Омикрон", Competitive);
        using (var conn = _db.Open())
        {
            var decliner = DeclinerFactory.CreateForString(DeclensionDAOFactory.CreateForPerson(conn));
            var controller = new KommersantMessagesController(new KommersantBridge(),
                new KommersantMessageProvider(new CaseData(), new SubmitionMessageService(decliner)), new ApplicationGenerationService(), decliner);
            var tab = new KommersantMessagesTabExternal(controller, "file:///kommersantMessagesTab.index.html");
            tab.OnTabInit(new Page(), null, new MonitoringProceduresSettings { FilterByManagerId = manager });

            var unsent = tab.GetContent("{\"limit\":10,\"offset\":0,\"showSubmitted\":false}");
            Assert.Contains("Омега", unsent);
            Assert.Contains("Омикрон", unsent);
            controller.SaveSubmitionList(new List<Kommersant.ProcedureInfo>
                { new Kommersant.ProcedureInfo { ManprocId = sent, ProcedureTypeId = new Guid(Competitive, 0, 0, new byte[8]) } });
            Assert.DoesNotContain("Омега", tab.GetContent("{\"limit\":10,\"offset\":0,\"showSubmitted\":false}"));
            var submitted = tab.GetContent("{\"limit\":10,\"offset\":0,\"showSubmitted\":true}");
            Assert.Contains("Омега", submitted);
            Assert.DoesNotContain("Омикрон", submitted);
            Assert.Contains("А40-1234/2024", (string)_db.Scalar("SELECT submit_message FROM ManagerProcedure WHERE manproc_id = @p0", sent));
        }
    }

    /// <summary>The host program's side of the claims tab: the confirmation is answered yes.</summary>
    class ClaimsBridge : IBridgeCreditorClaimTab
    {
        public void DoSendStatistic(string json) { }
        public void AlertInfo(string message, IWin32Window owner = null) { }
        public bool OkCancel(string message, IWin32Window owner = null) => true;
        public bool OpenClaimProps(GARTARO.MonitoringProcedures.CreditorClaim.Models.TabItemInfo item, IWin32Window owner = null) => false;
        public OBVEVO.Domain.CreditorClaim.ClaimReviewSent? OpenRevocationMark(Guid claimId, IWin32Window owner = null) => null;
        public bool AboutReceiving(GARTARO.MonitoringProcedures.CreditorClaim.Models.QueryInfo query, IWin32Window owner = null) => false;
        public bool AboutInclusion(GARTARO.MonitoringProcedures.CreditorClaim.Models.QueryInfo query, IWin32Window owner = null) => false;
        public void OpenCreditorSelectForEfsrb(IWin32Window owner = null) { }
    }

    Guid Claim(Guid manProcId, string creditor, short queue, bool receiptPublished, bool registeredPublished)
    {
        Guid contact = Guid.NewGuid(), registry = Guid.NewGuid(), claim = Guid.NewGuid();
        _db.Insert("Contact", ("contact_id", contact), ("lastname", creditor), ("type_id", new Guid("00000003-0000-0000-0000-000000000000")));
        _db.Insert("CreditorRegistry", ("registry_id", registry), ("contact_id", contact), ("manproc_id", manProcId), ("queue", queue));
        _db.Insert("CreditorClaim", ("claim_id", claim), ("root_id", claim), ("registry_id", registry), ("claim_sum", 1000m),
            ("receipt_date", new DateTime(2024, 4, 1)), ("include", false), ("is_denied", false));
        foreach (var (type, published) in new[] { ((short)25, receiptPublished), ((short)26, registeredPublished) })
            if (published)
                _db.Insert("EfrsbDemand", ("id", Guid.NewGuid()), ("item_id", claim), ("item_type", (short)6), ("message_type", type),
                    ("message_number", "1500" + type), ("message_date", new DateTime(2024, 4, 3)));
        return claim;
    }

    [Fact]
    public void Claims_tab_lists_claims_whose_EFRSB_messages_are_missing_and_drops_a_claim_denied_inclusion()
    {
        var manProcId = _db.Procedure(Manager, "Каппа", Competitive);
        Claim(manProcId, "Кредит-Один", 3, receiptPublished: true, registeredPublished: false);
        var second = Claim(manProcId, "Кредит-Два", 3, receiptPublished: false, registeredPublished: false);
        Claim(manProcId, "Кредит-Три", 3, receiptPublished: true, registeredPublished: true);
        Claim(manProcId, "Кредит-Текущий", 12, receiptPublished: false, registeredPublished: false);

        using (var form = new Form())
        {
            Assert.NotEqual(IntPtr.Zero, form.Handle);
            var page = new Page();
            var tab = new CreditorClaimTabExternal(new ClaimsBridge());
            tab.OnTabInit(page, form, new MonitoringProceduresSettings { FilterByManagerId = Manager });

            var all = page.Answer(tab.GetData("{\"FilterModel\":{\"limit\":10}}"));
            Assert.Contains("Кредит-Один", all);
            Assert.Contains("Кредит-Два", all);
            Assert.DoesNotContain("Кредит-Три", all);
            Assert.DoesNotContain("Кредит-Текущий", all);
            var receiptNotPublished = page.Answer(tab.GetData("{\"FilterModel\":{\"limit\":10,\"ReceivingCreditorDemandFilter\":1}}"));
            Assert.DoesNotContain("Кредит-Один", receiptNotPublished);
            Assert.Contains("Кредит-Два", receiptNotPublished);

            page.Answer(tab.DeniedInclusionInRegister("{\"Claim\":{\"ClaimId\":\"" + second + "\"}}"));
            Assert.DoesNotContain("Кредит-Два", page.Answer(tab.GetData("{\"FilterModel\":{\"limit\":10}}")));
        }
    }

    [Fact]
    public void A_claims_tab_request_that_fails_is_answered_with_the_error()
    {
        var page = new Page();
        var tab = new CreditorClaimTabExternal(new ClaimsBridge());
        tab.OnTabInit(page, null, new MonitoringProceduresSettings { FilterByManagerId = Manager });
        Assert.Contains("NullReferenceException", page.Answer(tab.GetData(""), "fail"));
    }
}
