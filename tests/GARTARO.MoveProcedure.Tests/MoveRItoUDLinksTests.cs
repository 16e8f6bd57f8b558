using System;
using System.IO;
using GARTARO.MoveProcedure.RItoUD.BO;
using GARTARO.MoveProcedure.RItoUD.Models;
using Newtonsoft.Json.Linq;
using OBVEVO.Common;
using Xunit;

/// <summary>
/// Links the RI → UD move must point at the copies it makes in the new procedure (MoveRItoUD over the
/// program's connection, as in MoveRItoUDTests).
/// </summary>
public class MoveRItoUDLinksTests : IClassFixture<SchemaDatabase>
{
    readonly SchemaDatabase _db;
    static readonly Guid RI = new Guid("0000000A-0000-0000-0000-000000000000"), UD = new Guid("0000000B-0000-0000-0000-000000000000");

    public MoveRItoUDLinksTests(SchemaDatabase db)
    {
        _db = db;
        _db.WriteSettings();
        var settings = Path.Combine(Environment.GetEnvironmentVariable("APPDATA"), "EvvoTo", "AMA", "settings.config");
        var storage = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), _db.Name, "fm")).FullName;
        File.WriteAllText(settings, File.ReadAllText(settings).Replace("</Settings>", $"<FMPATH>{storage}</FMPATH></Settings>"));
        Settings.Instance.Reload();
    }

    [Fact]
    public void A_representative_listed_twice_in_a_meeting_points_at_the_copy_in_both_places()
    {
        Guid repr = Guid.NewGuid();
        var ud = Move(ri =>
        {
            _db.Insert("AssemblyRepresentative", ("repr_id", repr), ("manproc_id", ri), ("name", "Кузнецов"));
            var list = "{\"представители\":[{\"id\":\"" + repr + "\"}]}";
            _db.Insert("Assembly", ("assembly_id", Guid.NewGuid()), ("manproc_id", ri), ("type", 0),
                ("json", "{\"idСобрания\":\"" + Guid.NewGuid() + "\",\"участники\":" + list + ",\"уведомления\":" + list + "}"));
        });

        var copy = _db.Scalar("SELECT repr_id FROM AssemblyRepresentative WHERE manproc_id = @p0", ud).ToString();
        var json = JObject.Parse((string)_db.Scalar("SELECT json FROM Assembly WHERE manproc_id = @p0", ud));
        Assert.Equal(copy, (string)json["участники"]["представители"][0]["id"]);
        Assert.Equal(copy, (string)json["уведомления"]["представители"][0]["id"]);
    }

    [Fact]
    public void A_transaction_linked_to_a_third_party_debt_points_at_the_debt_s_copy()
    {
        var ud = Move(ri =>
        {
            Guid debt = Guid.NewGuid(), account = Guid.NewGuid();
            _db.Insert("DeptorsDebt", ("ID", debt), ("manproc_id", ri), ("DebitorName", "ООО Дебитор"));
            _db.Insert("Account", ("account_id", account), ("manproc_id", ri), ("account_name", "Основной"));
            _db.Insert("AccountTransaction", ("transaction_id", Guid.NewGuid()), ("account_id", account), ("debtor_debt_id", debt));
        });

        Assert.Equal(_db.Scalar("SELECT ID FROM DeptorsDebt WHERE manproc_id = @p0", ud),
            _db.Scalar("SELECT T.debtor_debt_id FROM AccountTransaction T JOIN Account A ON A.account_id = T.account_id WHERE A.manproc_id = @p0", ud));
    }

    /// <summary>Moves a new RI procedure that <paramref name="fill"/> fills; returns the new UD procedure's id.</summary>
    Guid Move(Action<Guid> fill, DateTime? start = null)
    {
        Guid manager = Guid.NewGuid(), user = Guid.NewGuid(), debtor = Guid.NewGuid(), ri = Guid.NewGuid();
        _db.Insert("Manager", ("manager_id", manager), ("lastname", "Петров"), ("firstname", "Пётр"));
        _db.Insert("UserList", ("user_id", user), ("login", "petrov" + ri));
        _db.Insert("Deptor", ("deptor_id", debtor), ("name", "Сидоров Семён Семёнович"));
        _db.Insert("ManagerProcedure", ("manproc_id", ri), ("deptor_id", debtor), ("manager_id", manager), ("procedure_id", RI), ("closed", false));
        fill(ri);
        var row = new ManagerProcedureRow { ManagerId = manager, DeptorId = debtor, ProcedureId = UD, ProcedureStart = start };
        using (var conn = _db.Open())
            new MoveRItoUD(conn).MoveProcedure(ri, row, false, user);
        return row.ManprocId;
    }
}
