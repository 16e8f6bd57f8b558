using System;
using System.Collections.Concurrent;
using System.Linq;
using System.Threading.Tasks;
using System.Windows.Forms;
using GARTARO.MonitoringProcedures.EFRSB.IntroductionOfTheProcedure;
using GARTARO.MonitoringProcedures.EFRSB.IntroductionOfTheProcedure.Controllers;
using GARTARO.MonitoringProcedures.EFRSB.IntroductionOfTheProcedure.Models;
using GARTARO.MonitoringProcedures.Main;
using GARTARO.MonitoringProcedures.Main.DataModels;
using GARTARO.MonitoringProcedures.ProcedureList;
using GARTARO.MonitoringProcedures.ProcedureList.Controllers;
using GARTARO.MonitoringProcedures.Seed;
using Xunit;

/// <summary>
/// The monitoring window's settings and its tabs' lists, as the page asks for them through each
/// tab's host object, over a database made from the schema.
/// </summary>
public class MonitoringTests : IClassFixture<GartaroDatabase>
{
    readonly GartaroDatabase _db;
    static readonly Guid Manager = Guid.NewGuid(), OtherManager = Guid.NewGuid();
    const int Observation = 5, Competitive = 6, OldObservation = 1;

    public MonitoringTests(GartaroDatabase db)
    {
        _db = db;
    }

    /// <summary>The page's side: every script a tab runs, to read its answers.</summary>
    class Page : IWebScriptExecutor
    {
        readonly BlockingCollection<string> _scripts = new BlockingCollection<string>();
        public void ExecuteVoidScriptAsync(string javascript) => _scripts.Add(javascript);
        public Task<string> ExecuteScriptAsync(string javascript) { _scripts.Add(javascript); return Task.FromResult(string.Empty); }

        public string Answer(string taskId)
        {
            while (_scripts.TryTake(out var script, TimeSpan.FromSeconds(30)))
                if (script.Contains("'" + taskId + "'") || script.Contains("\"" + taskId + "\""))
                {
                    Assert.StartsWith("window.externalObj.success", script);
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
        public System.Collections.Generic.Dictionary<int, string> GetRegions() => new System.Collections.Generic.Dictionary<int, string>();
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
}
