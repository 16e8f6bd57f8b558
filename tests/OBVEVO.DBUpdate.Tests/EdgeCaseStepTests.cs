using System;
using Newtonsoft.Json.Linq;
using OBVEVO.DBUpdate;
using OBVEVO.DBUpdate.AccountUpdate;
using OBVEVO.DBUpdate.DebtorUpdate;
using OBVEVO.DBUpdate.ItemList;
using Xunit;

/// <summary>Steps on the rows that once broke them: new accounts, empty lists, links without actions.</summary>
public class EdgeCaseStepTests
{
    [Fact]
    public void NewDepositAndPledgeAccountsGetTheirOpeningOperation()
    {
        using (var db = new SchemaDatabase())
        {
            Guid manager = Guid.NewGuid(), contact = Guid.NewGuid(), type = Guid.NewGuid(), procedure;
            db.Insert("Manager", ("manager_id", manager), ("lastname", "Петров"));
            db.Insert("Contact", ("contact_id", contact), ("lastname", "Петров"));
            db.Insert("ProcedureList", ("procedure_id", type), ("name", "Конкурсное производство"));
            procedure = db.Procedure(manager, "ООО Ромашка", 0);
            db.Execute("UPDATE ManagerProcedure SET procedure_id = @p0, contact_id = @p1 WHERE manproc_id = @p2", type, contact, procedure);
            db.Insert("Account", ("account_id", Guid.NewGuid()), ("manproc_id", procedure), ("account_name", "Прочий"));

            new Update31201To3130().Update(db.Connection, null);

            Assert.Equal(2L, db.Scalar("SELECT count(*) FROM Account A JOIN AccountTransaction T ON T.account_id = A.account_id " +
                "WHERE A.account_name IN ('Задатки', 'Залоговый') AND T.transaction_type = 5 AND T.amount = 0 AND T.transaction_date IS NOT NULL"));
            Assert.Equal(2L, db.Scalar("SELECT count(*) FROM AccountTransaction"));
        }
    }

    [Fact]
    public void DebtorWithoutDependentsIsUpdatedToo()
    {
        using (var db = new SchemaDatabase())
        {
            Guid deptor = Guid.NewGuid();
            db.Insert("Deptor", ("deptor_id", deptor), ("category", "Физическое лицо"), ("json", "{\"dependents\":null}"));

            new DebtorInfoUpdate().Update(db.Connection, null);

            Assert.Equal(true, db.Scalar("SELECT is_employable FROM Deptor"));
            Assert.Equal("{\"dependents\":null}", db.Scalar("SELECT json FROM Deptor"));
        }
    }

    [Fact]
    public void MortgageeListLeftByTheEarlierStepBecomesTheItemsMortgagee()
    {
        using (var db = new SchemaDatabase("CREATE TABLE ItemList (item_id uuid PRIMARY KEY, is_personal boolean, json text)"))
        {
            // The entry has no address and the item no report.
            db.Execute("INSERT INTO ItemList VALUES (gen_random_uuid(), TRUE, @p0)",
                "{\"name\":\"Квартира\",\"agreement\":\"Договор 5\",\"mortgagee\":[{\"name\":\"Банк\",\"inn\":\"7707083893\"}]}");

            new PersonalPropertyUpdateMortgageeTo32301(db.Connection, null).Update();

            var json = JObject.Parse((string)db.Scalar("SELECT json FROM ItemList"));
            Assert.Equal("Банк", (string)json["mortgagee"]["name"]);
            Assert.Equal("Договор 5", (string)json["mortgagee"]["agreement"]);
            Assert.Equal("", (string)json["mortgagee"]["address"]["Город"]);
        }
    }

    [Fact]
    public void DocumentLinkedToNoActionMovesToItsNewGroup()
    {
        using (var db = new SchemaDatabase())
        {
            Guid document = new Guid("0000293D-0000-0000-0000-000000000000"), oldGroup = new Guid("00000011-0000-0000-0000-000000000000"),
                newGroup = new Guid("0000000B-0000-0000-0000-000000000000");
            db.Insert("Document", ("document_id", document), ("name", "Документ о выбытии оборудования"));
            db.Insert("DocumentGroup", ("documentgroup_id", oldGroup), ("name", "Прочие"));
            db.Insert("DocumentGroup", ("documentgroup_id", newGroup), ("name", "Имущество"));
            db.Insert("DocumentGroupValues", ("document_id", document), ("documentgroup_id", oldGroup));

            new Update31301To31302().Update(db.Connection, null);

            Assert.Equal(newGroup, db.Scalar("SELECT documentgroup_id FROM DocumentGroupValues WHERE document_id = @p0", document));
        }
    }
}
