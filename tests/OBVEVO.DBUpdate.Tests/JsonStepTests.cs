using System;
using Newtonsoft.Json.Linq;
using OBVEVO.DBUpdate.DebtorUpdate;
using OBVEVO.DBUpdate.ItemList;
using OBVEVO.DBUpdate.JsonUpdate;
using Xunit;

/// <summary>The steps that rewrite JSON kept in the rows, each on a table made for it.</summary>
public class JsonStepTests
{
    [Fact]
    public void SpouseAddressTextBecomesAnAddressObjectWithAnId()
    {
        using (var db = new SchemaDatabase("CREATE TABLE Deptor (deptor_id uuid PRIMARY KEY, category text, json text)"))
        {
            Guid person = Guid.NewGuid(), company = Guid.NewGuid();
            string spouses = "{\"spouses\":[{\"lastName\":\"Иванова\",\"address\":\"г. Тула, ул. Ленина, 1\"}],\"dependents\":[]}";
            db.Execute("INSERT INTO Deptor VALUES (@p0, 'Физическое лицо', @p1), (@p2, 'Юридическое лицо', @p1)", person, spouses, company);

            new DebtorSpouseJsonTo32700().Update(db.Connection, null);

            var spouse = (JObject)JObject.Parse((string)db.Scalar("SELECT json FROM Deptor WHERE deptor_id = @p0", person))["spouses"][0];
            Assert.Equal("г. Тула, ул. Ленина, 1", (string)spouse["address"]["aaddress"]);
            Assert.Equal("г. Тула, ул. Ленина, 1", (string)spouse["address"]["fullAddress"]);
            Assert.Equal("Иванова", (string)spouse["lastName"]);
            Guid id = Guid.Parse((string)spouse["id"]);
            Assert.Equal(spouses, db.Scalar("SELECT json FROM Deptor WHERE deptor_id = @p0", company));

            // A second run finds the new layout and keeps the spouse as it is.
            new DebtorSpouseJsonTo32700().Update(db.Connection, null);
            Assert.Equal(id.ToString(), (string)JObject.Parse((string)db.Scalar("SELECT json FROM Deptor WHERE deptor_id = @p0", person))["spouses"][0]["id"]);
        }
    }

    [Fact]
    public void ReceivableSaleFlagBecomesItsStatus()
    {
        using (var db = new SchemaDatabase("CREATE TABLE PersonalItem (item_id uuid PRIMARY KEY, json text)"))
        {
            Guid item = Guid.NewGuid();
            db.Execute("INSERT INTO PersonalItem VALUES (@p0, @p1)", item,
                "{\"Data\":{\"Shares\":[],\"AccountsReceivable\":[{\"name\":\"Долг ООО Ромашка\",\"object_is_sale\":true},{\"name\":\"Заём\",\"object_is_sale\":false}]}}");

            new JsonUpdate31303To3140().Update(db.Connection, null);

            var receivables = (JArray)JObject.Parse((string)db.Scalar("SELECT json FROM PersonalItem"))["Data"]["AccountsReceivable"];
            Assert.Equal("3", (string)receivables[0]["accounts_receivable_status"]);
            Assert.Equal("0", (string)receivables[1]["accounts_receivable_status"]);
            Assert.False((bool)receivables[0]["object_is_sale"]);
            Assert.Equal("", (string)receivables[0]["object_write_off_reason"]);
            Assert.Equal("Долг ООО Ромашка", (string)receivables[0]["name"]);
        }
    }

    [Fact]
    public void FirstMortgageeOfTheListBecomesTheItemsMortgagee()
    {
        using (var db = new SchemaDatabase("CREATE TABLE ItemList (item_id uuid PRIMARY KEY, is_personal boolean, json text)"))
        {
            Guid item = Guid.NewGuid(), noMortgagee = Guid.NewGuid();
            db.Execute("INSERT INTO ItemList VALUES (@p0, TRUE, @p1)", noMortgagee,
                "{\"name\":\"Гараж\",\"agreement\":\"Договор 7\",\"mortgagee_report\":\"Отчёт 3\",\"mortgagee\":[]}");
            db.Execute("INSERT INTO ItemList VALUES (@p0, TRUE, @p1)", item,
                "{\"name\":\"Квартира\",\"mortgageeId\":\"1\",\"agreement\":\"Договор 5\",\"mortgagee_report\":\"\"," +
                "\"mortgagee\":[{\"name\":\"Банк\",\"inn\":\"7707083893\",\"address\":{\"City\":{\"text\":\"Москва\"},\"HouseNumber\":\"19\",\"text\":\"Москва, 19\"}}]}");

            new PersonalPropertyUpdateMortgagee32103To32200().Update(db.Connection, null);

            var json = JObject.Parse((string)db.Scalar("SELECT json FROM ItemList WHERE item_id = @p0", item));
            Assert.Equal(JTokenType.Object, json["mortgagee"].Type);
            Assert.Equal("Банк", (string)json["mortgagee"]["name"]);
            Assert.Equal("Договор 5", (string)json["mortgagee"]["agreement"]);
            Assert.Equal("Москва", (string)json["mortgagee"]["address"]["Город"]);
            Assert.Null(json["mortgageeId"]);
            Assert.Equal("Квартира", (string)json["name"]);
            var empty = JObject.Parse((string)db.Scalar("SELECT json FROM ItemList WHERE item_id = @p0", noMortgagee))["mortgagee"];
            Assert.Equal("Договор 7|Отчёт 3", (string)empty["agreement"] + "|" + (string)empty["report"]);
        }
    }
}
