using System;
using System.IO;
using GARTARO.MoveProcedure.RItoUD.BO;
using GARTARO.MoveProcedure.RItoUD.Models;
using OBVEVO.Common;
using Xunit;

/// <summary>
/// The move of a deceased debtor's estate sale (РИ) into a deceased's-estate procedure (УД), as the
/// procedure form starts it (132 ManagerProcedureForm.Save → MoveRItoUD on the program's connection),
/// over a database made from the schema and a file storage in a temporary folder.
/// </summary>
public class MoveRItoUDTests : IClassFixture<SchemaDatabase>
{
    readonly SchemaDatabase _db;
    static readonly Guid RI = new Guid("0000000A-0000-0000-0000-000000000000"), UD = new Guid("0000000B-0000-0000-0000-000000000000");

    public MoveRItoUDTests(SchemaDatabase db)
    {
        _db = db;
        _db.WriteSettings();
        var settings = Path.Combine(Environment.GetEnvironmentVariable("APPDATA"), "EvvoTo", "AMA", "settings.config");
        var storage = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), _db.Name, "fm")).FullName;
        File.WriteAllText(settings, File.ReadAllText(settings).Replace("</Settings>", $"<FMPATH>{storage}</FMPATH></Settings>"));
        Settings.Instance.Reload();
    }

    [Fact]
    public void The_move_copies_the_procedures_mail_registry_meetings_and_third_party_property_into_the_new_procedure_and_closes_the_old()
    {
        Guid manager = Guid.NewGuid(), user = Guid.NewGuid(), debtor = Guid.NewGuid(), ri = Guid.NewGuid();
        _db.Insert("Manager", ("manager_id", manager), ("lastname", "Петров"), ("firstname", "Пётр"), ("middlename", "Петрович"));
        _db.Insert("UserList", ("user_id", user), ("login", "petrov"));
        _db.Insert("Deptor", ("deptor_id", debtor), ("name", "Сидоров Семён Семёнович"));
        _db.Insert("ManagerProcedure", ("manproc_id", ri), ("deptor_id", debtor), ("manager_id", manager), ("procedure_id", RI), ("closed", false));
        Guid registry = Guid.NewGuid(), repr = Guid.NewGuid(), meeting = Guid.NewGuid(), creditor = Guid.NewGuid();
        _db.Insert("MailRegistry", ("registry_id", registry), ("manproc_id", ri), ("registry_name", "Реестр 1"), ("post_track_number", "80080012345678"));
        _db.Insert("MailOut", ("mail_id", Guid.NewGuid()), ("manproc_id", ri), ("mail_registry_id", registry), ("mail_number", "1"),
            ("contact_data", "ИФНС № 1"), ("document_info", "Запрос"), ("delivery_date", new DateTime(2024, 3, 5)),
            ("reply_date", new DateTime(2024, 3, 20)), ("remember_date", new DateTime(2024, 3, 15)), ("parent_id", Guid.NewGuid()));
        _db.Insert("MailIn", ("mail_id", Guid.NewGuid()), ("manproc_id", ri), ("mail_number", "2"), ("contact_data", "Банк"),
            ("document_info", "Ответ"), ("receive_date", new DateTime(2024, 3, 21)));
        _db.Insert("CreditorRegistry", ("registry_id", creditor), ("root_id", creditor), ("manproc_id", ri), ("name", "ПАО Банк"),
            ("creditor_bank_licschet", "40817810000000000001"));
        _db.Insert("AssemblyRepresentative", ("repr_id", repr), ("manproc_id", ri), ("name", "Иванов"), ("is_default", true));
        _db.Insert("Assembly", ("assembly_id", meeting), ("manproc_id", ri), ("type", 0), ("assembly_address", "Москва, ул. Мира, 1"),
            ("assembly_note", "очное"), ("json", "{\"idСобрания\":\"" + meeting + "\",\"участники\":{\"представители\":[{\"id\":\"" + repr + "\"}]}}"));
        _db.Insert("DeptorsProperty", ("ID", Guid.NewGuid()), ("manproc_id", ri), ("PropName", "Автомобиль"), ("author", user));

        using (var conn = _db.Open())
            new MoveRItoUD(conn).MoveProcedure(ri, new ManagerProcedureRow { ManagerId = manager, DeptorId = debtor, ProcedureId = UD }, false, user);

        var ud = (Guid)_db.Scalar("SELECT manproc_id FROM ManagerProcedure WHERE procedure_id = @p0 AND deptor_id = @p1", UD, debtor);
        Assert.True((bool)_db.Scalar("SELECT closed FROM ManagerProcedure WHERE manproc_id = @p0", ri));
        object Copied(string sql) => _db.Scalar(sql + " AND manproc_id = @p0", ud);
        Assert.Equal("80080012345678", Copied("SELECT post_track_number FROM MailRegistry WHERE registry_name = 'Реестр 1'"));
        Assert.Equal(new DateTime(2024, 3, 15), Copied("SELECT remember_date FROM MailOut WHERE contact_data = 'ИФНС № 1' AND mail_registry_id IS NOT NULL"));
        Assert.Equal(new DateTime(2024, 3, 21), Copied("SELECT receive_date FROM MailIn WHERE document_info = 'Ответ'"));
        Assert.Equal("40817810000000000001", Copied("SELECT creditor_bank_licschet FROM CreditorRegistry WHERE name = 'ПАО Банк'"));
        Assert.Equal("очное", Copied("SELECT assembly_note FROM Assembly WHERE assembly_address = 'Москва, ул. Мира, 1'"));
        Assert.Equal(true, Copied("SELECT is_default FROM AssemblyRepresentative WHERE name = 'Иванов'"));
        Assert.Equal(user, Copied("SELECT author FROM DeptorsProperty WHERE PropName = 'Автомобиль'"));
    }
}
