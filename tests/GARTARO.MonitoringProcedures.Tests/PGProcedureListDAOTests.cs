using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Threading.Tasks;
using GARTARO.MonitoringProcedures.Main;
using GARTARO.MonitoringProcedures.Main.DataModels;
using GARTARO.MonitoringProcedures.ProcedureList;
using GARTARO.MonitoringProcedures.ProcedureList.Controllers;
using GARTARO.MonitoringProcedures.Seed;
using Xunit;

/// <summary>
/// The procedures list tab filtered by a next session date, over a database made from the schema.
/// </summary>
public class PGProcedureListDAOTests : IClassFixture<SchemaDatabase>
{
    readonly SchemaDatabase _db;
    static readonly Guid Manager = Guid.NewGuid();

    public PGProcedureListDAOTests(SchemaDatabase db)
    {
        _db = db;
        _db.WriteSettings();
    }

    class Page : IWebScriptExecutor
    {
        public readonly BlockingCollection<string> Scripts = new BlockingCollection<string>();
        public void ExecuteVoidScriptAsync(string javascript) => Scripts.Add(javascript);
        public Task<string> ExecuteScriptAsync(string javascript) { Scripts.Add(javascript); return Task.FromResult(string.Empty); }
    }

    class ListBridge : IProcedureListBridge
    {
        public Dictionary<int, string> GetRegions() => new Dictionary<int, string>();
        public Guid GetCurrentUserId() => Guid.Empty;
        public bool IsEnterprise() => false;
        public void FixSettingsIfClosedProcedure() { }
    }

    [Fact]
    public void A_session_at_the_next_midnight_is_not_listed_for_the_day_before()
    {
        var today = _db.Procedure(Manager, "Сессия-днём", 6);
        var tomorrow = _db.Procedure(Manager, "Сессия-в-полночь", 6);
        _db.Execute("UPDATE ManagerProcedure SET next_session_date = @p0 WHERE manproc_id = @p1", new DateTime(2024, 3, 5, 15, 0, 0), today);
        _db.Execute("UPDATE ManagerProcedure SET next_session_date = @p0 WHERE manproc_id = @p1", new DateTime(2024, 3, 6), tomorrow);

        var page = new Page();
        var tab = new ProcedureListTabExternal(new ProcedureListController(new ListBridge()), "file:///procedurelist.html");
        tab.OnTabInit(page, null, new MonitoringProceduresSettings { FilterByManagerId = Manager, LoadProceduresByClosed = ProceduresCloseTypes.All });
        var taskId = tab.GetViewContent(
            "{\"limit\":10,\"offset\":0,\"nextSessionDateSearch\":\"05.03.2024\",\"sortByProcedureStart\":\"none\",\"sortByNextSessionDate\":\"none\"}");

        string answer = null;
        while (answer == null && page.Scripts.TryTake(out var script, TimeSpan.FromSeconds(30)))
            if (script.Contains(taskId)) answer = script;
        Assert.StartsWith("window.externalObj.success", answer);
        Assert.Contains("Сессия-днём", answer);
        Assert.DoesNotContain("Сессия-в-полночь", answer);
    }
}
