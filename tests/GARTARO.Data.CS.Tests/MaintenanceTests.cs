using System;
using GARTARO.Data.CS.Maintenance.BO;
using Xunit;

/// <summary>
/// The database maintenance offers for deletion the manager's closed procedures whose closing and
/// last switch both lie two years back or more.
/// </summary>
public class MaintenanceTests : IClassFixture<SchemaDatabase>
{
    readonly SchemaDatabase _db;

    public MaintenanceTests(SchemaDatabase db) { _db = db; }

    Guid Procedure(Guid manager, bool closed, DateTime closedOn, DateTime switchedOn)
    {
        var manproc = Guid.NewGuid();
        _db.Insert("ManagerProcedure", ("manproc_id", manproc), ("manager_id", manager), ("closed", closed),
            ("gartaro_procedure_close_date", closedOn), ("gartaro_procedure_switch_date", switchedOn));
        return manproc;
    }

    [Fact]
    public void Only_procedures_closed_and_untouched_for_two_years_are_offered_for_deletion()
    {
        Guid me = Guid.NewGuid(), other = Guid.NewGuid();
        DateTime old = DateTime.Today.AddYears(-3), recent = DateTime.Today.AddMonths(-6);
        var due = Procedure(me, true, old, old);
        Procedure(me, true, old, recent);
        Procedure(me, true, recent, old);
        Procedure(me, false, old, old);
        var othersDue = Procedure(other, true, old, old);

        using (var conn = _db.Open())
        {
            var bo = new MaintenanceBO(conn);

            var mine = bo.GetProceduresIdsForDelete(me);
            Assert.Equal(new[] { due }, mine.Keys);
            Assert.True(mine[due]);
            Assert.Equal(2, bo.GetProceduresIdsForDelete(null).Count);
            Assert.Contains(othersDue, bo.GetProceduresIdsForDelete(null).Keys);
        }
    }
}
