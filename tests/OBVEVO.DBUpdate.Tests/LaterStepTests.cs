using System;
using Newtonsoft.Json.Linq;
using Npgsql;
using OBVEVO.DBUpdate.DebtorFamily;
using OBVEVO.DBUpdate.DebtorUpdate;
using OBVEVO.DBUpdate.ItemList;
using OBVEVO.DBUpdate.MailUpdate;
using OBVEVO.DBUpdate.MettingUpdate;
using Xunit;

/// <summary>The update steps of 4.200 to 6.400, each on the program's schema, run for their own version only.</summary>
public class LaterStepTests : IClassFixture<SchemaDatabase>
{
    readonly SchemaDatabase _db;

    public LaterStepTests(SchemaDatabase db) { _db = db; }

    object Scalar(NpgsqlConnection conn, string sql, Guid id)
    {
        using (var cmd = new NpgsqlCommand(sql, conn))
        {
            cmd.Parameters.AddWithValue("id", id);
            var result = cmd.ExecuteScalar();
            return result is DBNull ? null : result;
        }
    }

    [Fact]
    public void SpousesThenDependentsAndHeirsMoveFromTheDebtorsJsonToItsFamily()
    {
        Guid debtor = Guid.NewGuid();
        _db.Insert("Deptor", ("deptor_id", debtor), ("sex", true), ("json",
            "{\"spouses\":[{\"lastName\":\"Иванова\",\"firstName\":\"Анна\"}]," +
            "\"dependents\":[{\"lastName\":\"Иванов\",\"firstName\":\"Пётр\",\"livingWageType\":\"половина\",\"notificationReachAge\":\"age18\"}]," +
            "\"heirs\":[{\"lastName\":\"Сидоров\",\"firstName\":\"Иван\"}],\"info\":\"x\"}"));
        using (var conn = _db.Open())
        {
            MoveDebtorJsonToDebtorFamilyTo6300.RunUpdate(new Version(6, 200), conn, null, null);
            Assert.Equal(0L, Scalar(conn, "SELECT count(*) FROM debtors_family WHERE debtor_id = @id", debtor));

            MoveDebtorJsonToDebtorFamilyTo6300.RunUpdate(new Version(6, 300), conn, null, null);
            Assert.Equal("Иванова", Scalar(conn, "SELECT lastname FROM debtors_family WHERE debtor_id = @id", debtor));
            var json = JObject.Parse((string)Scalar(conn, "SELECT json FROM Deptor WHERE deptor_id = @id", debtor));
            Assert.Null(json["spouses"]);
            Assert.Equal(1, (int)json["dependents"][0]["livingWageType"]);
            Assert.Equal(1, (int)json["dependents"][0]["notificationReachAge"]);

            MoveDependentsHeirsToDebtorFamilyTo6400.RunUpdate(new Version(6, 400), conn, null);
            Assert.Equal(1L, Scalar(conn, "SELECT count(*) FROM debtors_family WHERE debtor_id = @id AND is_dependent AND lastname = 'Иванов'", debtor));
            Assert.Equal(1L, Scalar(conn, "SELECT count(*) FROM debtors_family WHERE debtor_id = @id AND is_heir AND lastname = 'Сидоров'", debtor));
            json = JObject.Parse((string)Scalar(conn, "SELECT json FROM Deptor WHERE deptor_id = @id", debtor));
            Assert.Null(json["dependents"]);
            Assert.Null(json["heirs"]);
            Assert.Equal("x", (string)json["info"]);
        }
    }

    [Fact]
    public void DependentsTextJoinsTheDebtorsDependents()
    {
        Guid debtor = Guid.NewGuid();
        _db.Insert("Deptor", ("deptor_id", debtor), ("json", "{\"dependents\":[{\"lastName\":\"А\"}],\"dependentsJson\":\"[{\\\"lastName\\\":\\\"Б\\\"}]\"}"));
        using (var conn = _db.Open())
        {
            DebtorDependentsJsonTo4200.UpdateDetorDependentsTo4200(new Version(4, 200), conn, null);
            var json = JObject.Parse((string)Scalar(conn, "SELECT json FROM Deptor WHERE deptor_id = @id", debtor));
            Assert.Null(json["dependentsJson"]);
            Assert.Equal("Б", (string)json["dependents"][1]["lastName"]);
            Assert.True((bool)json["dependents"][1]["isDependent"]);
        }
    }

    [Fact]
    public void DebtorNameLineBreaksBecomeSpaces()
    {
        Guid debtor = Guid.NewGuid();
        _db.Insert("Deptor", ("deptor_id", debtor), ("name", "ООО\r\n «Ромашка»"), ("fullname", "Общество\nс ограниченной ответственностью"));
        using (var conn = _db.Open())
        {
            DebtorNameNewLineTo4400.UpdateDebtorNameNewLineTo4400(new Version(4, 400), conn, null);
            Assert.Equal("ООО «Ромашка»", Scalar(conn, "SELECT name FROM Deptor WHERE deptor_id = @id", debtor));
            Assert.Equal("Общество с ограниченной ответственностью", Scalar(conn, "SELECT fullname FROM Deptor WHERE deptor_id = @id", debtor));
        }
    }

    [Fact]
    public void AbsenteeFlagFollowsTheMeetingsKindAndType()
    {
        Guid absentee = Guid.NewGuid(), inPerson = Guid.NewGuid(), workers = Guid.NewGuid();
        _db.Insert("Assembly", ("assembly_id", absentee), ("type", 0), ("json", "{\"видСобрания\":\"заочное\"}"));
        _db.Insert("Assembly", ("assembly_id", inPerson), ("type", 2), ("json", "{\"видСобрания\":\"очное\"}"));
        _db.Insert("Assembly", ("assembly_id", workers), ("type", 3), ("json", "{\"видСобрания\":\"заочное\"}"));
        using (var conn = _db.Open())
        {
            AssemblyTo5100.UpdateAssemblyTo5100(new Version(5, 100), conn, null);
            Assert.Equal(true, Scalar(conn, "SELECT is_absentee FROM Assembly WHERE assembly_id = @id", absentee));
            Assert.Equal(false, Scalar(conn, "SELECT is_absentee FROM Assembly WHERE assembly_id = @id", inPerson));
            Assert.Equal(false, Scalar(conn, "SELECT is_absentee FROM Assembly WHERE assembly_id = @id", workers));
        }
    }

    [Fact]
    public void PersonListTypeNamesPointAtTheCurrentPersonClasses()
    {
        Guid mail = Guid.NewGuid();
        _db.Insert("MailOut", ("mail_id", mail), ("personList_json",
            "[{\"$type\":\"Old.Namespace.SpouseInfo, OldAssembly\",\"lastName\":\"Иванова\"},{\"$type\":\"Old.Namespace.Unknown, OldAssembly\"}]"));
        using (var conn = _db.Open())
        {
            MailOutTo52002.UpdatePersonListJson(new Version(5, 200, 2), conn, null);
            var persons = JArray.Parse((string)Scalar(conn, "SELECT personList_json FROM MailOut WHERE mail_id = @id", mail));
            Assert.Equal("OBVEVO.Domain.PacketRequest.SpouseInfo, OBVEVO.Domain", (string)persons[0]["$type"]);
            Assert.Equal("Old.Namespace.Unknown, OldAssembly", (string)persons[1]["$type"]);
        }
    }

    [Fact]
    public void CitizensPropertyJsonFillsTheEmptyColumns()
    {
        Guid item = Guid.NewGuid();
        _db.Insert("ItemList", ("item_id", item), ("manproc_id", Guid.NewGuid()), ("group_id", Guid.NewGuid()), ("is_personal", true),
            ("report_string", "своя строка"), ("json", "{\"reportString\":\"из json\",\"inventoryReport\":\"опись\",\"itemNumber\":7,\"isExcluded\":true,\"reasonForExcluded\":\"единственное жильё\"}"));
        using (var conn = _db.Open())
        {
            ItemList32901To3300.UpdateItemListTo3300(new Version(3, 300), conn, null);
            PersonalPropertyUpdateReason33001To4100.UpdateItemListPersonalItemTo4100(new Version(4, 1, 0), conn, null);
            Assert.Equal("своя строка", Scalar(conn, "SELECT report_string FROM ItemList WHERE item_id = @id", item));
            Assert.Equal("опись", Scalar(conn, "SELECT inventory_report FROM ItemList WHERE item_id = @id", item));
            Assert.Equal(7, Scalar(conn, "SELECT item_number FROM ItemList WHERE item_id = @id", item));
            Assert.Equal("единственное жильё", Scalar(conn, "SELECT reason_for_exclusion FROM ItemList WHERE item_id = @id", item));
            Assert.Equal(true, Scalar(conn, "SELECT item_exclude FROM ItemList WHERE item_id = @id", item));
        }
    }
}
