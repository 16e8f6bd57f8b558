using System;
using GARTARO.Robot;
using GARTARO.Robot.mdb;
using Xunit;

/// <summary>
/// What the robot's case repository writes for one procedure, over the database.
/// </summary>
public class CaseRegistrationTests : IClassFixture<SchemaDatabase>
{
    readonly SchemaDatabase _db;

    public CaseRegistrationTests(SchemaDatabase db)
    {
        _db = db;
        _db.WriteSettings();
    }

    class Today : ITimeProvider
    {
        public DateTime Now => new DateTime(2024, 3, 4, 10, 0, 0);
    }

    [Fact]
    public void A_publication_is_registered_for_its_own_procedure_only()
    {
        var manager = Guid.NewGuid();
        var published = _db.Procedure(manager, "Омега", 5);
        var other = _db.Procedure(manager, "Дельта", 5);
        using (var conn = _db.Open())
        {
            var cases = new Дело(new ActualGuidProvider(), conn, new Today());
            cases.ЗарегистрироватьПубликацию(new Публикация { ПроцедураID = published.ToString(), Дата = new DateTime(2024, 3, 2) });
        }

        Assert.Equal(new DateTime(2024, 3, 2), _db.Scalar("SELECT publication_date FROM ManagerProcedure WHERE manproc_id = @p0", published));
        Assert.Null(_db.Scalar("SELECT publication_date FROM ManagerProcedure WHERE manproc_id = @p0", other));
    }
}
