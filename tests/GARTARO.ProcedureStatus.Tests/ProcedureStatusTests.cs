using System;
using System.Collections.Generic;
using System.Windows.Forms;
using GARTARO.ProcedureStatus.Core;
using GARTARO.ProcedureStatus.Data;
using GARTARO.ProcedureStatus.Interfaces;
using OBVEVO.Domain.ManagerProcedure;
using Xunit;

/// <summary>
/// The completion result of a procedure saved and read back through the procedure status
/// controller and its DAO, over a database made from the schema.
/// </summary>
public class ProcedureStatusTests : IClassFixture<SchemaDatabase>
{
    readonly SchemaDatabase _db;

    public ProcedureStatusTests(SchemaDatabase db)
    {
        _db = db;
        _db.WriteSettings();
    }

    /// <summary>The host program's side: the EFRSB text and the linked EFRSB demand.</summary>
    class Bridge : IProcedureStatusBridge
    {
        public readonly List<string> Calls = new List<string>();
        public string GetEfrsbText(Guid manProcId, ProcedureFinishStatus status, bool isRd) => "ЕФРСБ: " + status;
        public string OpenEfrsbMessageDataForm(ManagerProcedureFinishModel model, bool isRd, IWin32Window owner) => null;
        public void CreateOrUpdateEfrsbDemand(ManagerProcedureFinishModel model, bool isRd) => Calls.Add("demand " + model.ProcedureFinishStatus);
        public void DeleteLinkedEfrsbDemand(Guid manProcId) => Calls.Add("delete demand");
        public void SendStatistic(int markNumber) { }
    }

    short StoredStatus(Guid manProcId) =>
        (short)_db.Scalar("SELECT procedure_status FROM ManagerProcedure WHERE manproc_id = @p0", manProcId);

    [Fact]
    public void Completion_is_saved_with_the_procedure_status_changed_and_withdrawn_when_none_is_chosen()
    {
        var court = Guid.NewGuid();
        _db.Insert("Contact", ("contact_id", court), ("lastname", "Арбитражный суд города Москвы"));
        var manProcId = _db.Procedure(Guid.NewGuid(), "Омега", 10);
        using (var conn = _db.Open())
        using (var cmd = conn.CreateCommand())
        {
            cmd.CommandText = "UPDATE ManagerProcedure SET contact_id = @c WHERE manproc_id = @id";
            cmd.Parameters.AddWithValue("c", court);
            cmd.Parameters.AddWithValue("id", manProcId);
            cmd.ExecuteNonQuery();
        }
        var bridge = new Bridge();
        var controller = new ProcedureStatusController(new ProcedureStatusDAO(), bridge);

        // No finish row yet: the procedure's court stands in for the court of the act (the page sends it back).
        var fresh = controller.GetProcedureFinishInfo(manProcId, false);
        Assert.Equal(ProcedureFinishStatus.Active, fresh.ProcedureFinishStatus);
        Assert.Equal("Арбитражный суд города Москвы", fresh.CourtName);

        controller.SaveProcedureFinishData(new ManagerProcedureFinishModel
        {
            ManProcId = manProcId, ProcedureFinishStatus = ProcedureFinishStatus.Completed, CourtAct = CourtAct.Definition, CourtName = fresh.CourtName,
            CourtDate = new DateTime(2024, 9, 2), ReleaseType = ReleaseType.Accepted, ReleaseText = "освобождён от обязательств"
        }, false);
        Assert.Equal(1, StoredStatus(manProcId));
        var completed = controller.GetProcedureFinishInfo(manProcId, false);
        Assert.Equal(ProcedureFinishStatus.Completed, completed.ProcedureFinishStatus);
        Assert.Equal("освобождён от обязательств", completed.ReleaseText);
        Assert.Equal(new DateTime(2024, 9, 2), completed.CourtDate);
        Assert.Equal("ЕФРСБ: Completed", completed.EfrsbText);

        // Production finished instead: the definition is kept, the release text gives way to the default.
        controller.SaveProcedureFinishData(new ManagerProcedureFinishModel
        {
            ManProcId = manProcId, ProcedureFinishStatus = ProcedureFinishStatus.ProductionFinished, CourtName = fresh.CourtName,
            Definition = Definition.NoFunds
        }, false);
        var finished = controller.GetProcedureFinishInfo(manProcId, false);
        Assert.Equal(Definition.NoFunds, finished.Definition);
        Assert.StartsWith("требований кредиторов, предусмотренных", finished.ReleaseText);
        Assert.Null(_db.Scalar("SELECT release_text FROM ManagerProcedureFinish WHERE manproc_id = @p0", manProcId) as string);

        controller.SaveProcedureFinishData(new ManagerProcedureFinishModel { ManProcId = manProcId, ProcedureFinishStatus = ProcedureFinishStatus.Active }, false);
        Assert.Equal(0, StoredStatus(manProcId));
        Assert.Equal(0L, _db.Scalar("SELECT COUNT(*) FROM ManagerProcedureFinish WHERE manproc_id = @p0", manProcId));
        Assert.Equal(new[] { "demand Completed", "demand ProductionFinished", "delete demand" }, bridge.Calls);
    }
}
