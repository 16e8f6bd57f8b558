using System;
using System.Linq;
using GARTARO.Data.CS.BuildingDeveloper;
using GARTARO.Data.CS.BuildingDeveloper.Document;
using OBVEVO.Data;
using Xunit;

/// <summary>
/// The creditor's extract for the territories' development fund: one entry per building claim,
/// named by the kind of premises in the claim, with the building's address.
/// </summary>
public class ExtractFundTests : IClassFixture<SchemaDatabase>
{
    readonly SchemaDatabase _db;

    public ExtractFundTests(SchemaDatabase db) { _db = db; }

    [Fact]
    public void A_parking_space_claim_is_extracted_as_a_claim_for_a_parking_place()
    {
        Guid manproc = Guid.NewGuid(), deptor = Guid.NewGuid(), manager = Guid.NewGuid(), creditor = Guid.NewGuid(),
            building = Guid.NewGuid(), registry = Guid.NewGuid(), claim = Guid.NewGuid();
        _db.Insert("Deptor", ("deptor_id", deptor), ("name", "ООО Застройщик"));
        _db.Insert("Manager", ("manager_id", manager), ("lastname", "Иванов"), ("firstname", "Иван"));
        _db.Insert("ManagerProcedure", ("manproc_id", manproc), ("deptor_id", deptor), ("manager_id", manager),
            ("procedure_id", DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedingsNew)));
        _db.Insert("Contact", ("contact_id", creditor), ("lastname", "ООО Дольщик"), ("type_id", new Guid("00000003-0000-0000-0000-000000000000")), 
            ("post_index", "170000"), ("country", "Россия"), ("region1", "Тверская обл."), ("city", "Тверь"), ("a_address", "ул. Садовая, 1"),
            ("post_index2", ""), ("country2", ""), ("region2", ""), ("city2", ""), ("a_address2", ""));
        _db.Insert("Building", ("building_id", building), ("manproc_id", manproc), ("name", "Дом 1"), ("post_index", "170001"), ("province", "Тверская обл."), ("city", "Тверь"), ("address", "ул. Новая, 5"));
        _db.Insert("CreditorRegistry", ("registry_id", registry), ("contact_id", creditor), ("name", ""), ("manproc_id", manproc),
            ("queue", (short)100), ("part", (short)0), ("creditor_no", 1), ("date_in", new DateTime(2024, 1, 10)));
        _db.Insert("CreditorClaim", ("claim_id", claim), ("root_id", claim), ("registry_id", registry), ("building_id", building),
            ("building_premise_info", "{\"premiseType\": 4}"), ("building_sum", 900000m), ("building_rest", 900000m), ("claim", "Договор № 3"),
            ("date_in", new DateTime(2024, 2, 1)), ("include", true));
        using (var conn = _db.Open())
        {
            DB.g_Connection = conn;
            try
            {
                var extract = new ExtractFundController(creditor, manproc, false).GetItemsDataForDocument().Single();

                var entry = Assert.Single(extract.BuildingClaims);
                Assert.Equal("Требование о передаче машино-места", entry.Kind);
                Assert.Contains("ул. Новая, 5", entry.PremiseData.BuildingAddress);
                Assert.Equal("ООО Дольщик", extract.CreditorName);
            }
            finally
            {
                DB.g_Connection = null;
            }
        }
    }

    [Fact]
    public void A_claim_whose_premise_data_holds_null_is_extracted_with_the_default_premise_data()
    {
        Guid manproc = Guid.NewGuid(), deptor = Guid.NewGuid(), manager = Guid.NewGuid(), creditor = Guid.NewGuid(),
            registry = Guid.NewGuid(), claim = Guid.NewGuid();
        _db.Insert("Deptor", ("deptor_id", deptor), ("name", "ООО Застройщик"));
        _db.Insert("Manager", ("manager_id", manager), ("lastname", "Иванов"), ("firstname", "Иван"));
        _db.Insert("ManagerProcedure", ("manproc_id", manproc), ("deptor_id", deptor), ("manager_id", manager),
            ("procedure_id", DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedingsNew)));
        _db.Insert("Contact", ("contact_id", creditor), ("lastname", "Петров"), ("type_id", new Guid("00000003-0000-0000-0000-000000000000")),
            ("post_index", "170000"), ("country", "Россия"), ("region1", "Тверская обл."), ("city", "Тверь"), ("a_address", "ул. Садовая, 2"),
            ("post_index2", ""), ("country2", ""), ("region2", ""), ("city2", ""), ("a_address2", ""));
        _db.Insert("CreditorRegistry", ("registry_id", registry), ("contact_id", creditor), ("name", ""), ("manproc_id", manproc),
            ("queue", (short)100), ("part", (short)0), ("creditor_no", 1), ("date_in", new DateTime(2024, 1, 10)));
        _db.Insert("CreditorClaim", ("claim_id", claim), ("root_id", claim), ("registry_id", registry),
            ("building_premise_info", "null"), ("building_sum", 500000m), ("building_rest", 500000m), ("claim", "Договор № 4"),
            ("date_in", new DateTime(2024, 2, 1)), ("include", true));
        using (var conn = _db.Open())
        {
            DB.g_Connection = conn;
            try
            {
                var extract = new ExtractFundController(creditor, manproc, false).GetItemsDataForDocument().Single();

                var entry = Assert.Single(extract.BuildingClaims);
                Assert.Equal("Требование о передаче жилого помещения", entry.Kind);
                Assert.Equal("руб.", entry.PremiseData.CurrencyUnit);
            }
            finally
            {
                DB.g_Connection = null;
            }
        }
    }

    [Fact]
    public void A_flat_claim_is_extracted_as_a_claim_for_a_residential_premise()
    {
        var claim = new CreditorRegistryDS().CreditorClaim.NewCreditorClaimRow();
        claim.building_premise_info = "{\"premiseType\": 1}";
        claim.building_sum = 100m;
        claim.building_rest = 100m;
        claim.claim = "Договор № 5";

        Assert.Equal("Требование о передаче жилого помещения", claim.ToExtractFundBuildingClaim(null).Kind);
    }
}
