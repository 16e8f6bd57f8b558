using System;
using System.Linq;
using GARTARO.Data.CS.BuildingDeveloper.BO;
using GARTARO.Data.CS.BuildingDeveloper.Model;
using Npgsql;
using Xunit;

/// <summary>
/// The builder's mass repayment by building object (BuildingMassRepaymentBO): the object's open claims
/// are repaid with their sum on the object, one history record per claim and one per group of
/// co-creditors, numbered on from the object's last record; the repaid claims are open no longer.
/// </summary>
public class BuildingMassRepaymentTests : IClassFixture<SchemaDatabase>
{
    readonly SchemaDatabase _db;

    public BuildingMassRepaymentTests(SchemaDatabase db) { _db = db; }

    int _lines;

    Guid Claim(Guid registryId, Guid buildingId, decimal buildingSum, Guid? groupId = null)
    {
        var claimId = Guid.NewGuid();
        _db.Insert("CreditorClaim", ("claim_id", claimId), ("root_id", claimId), ("registry_id", registryId), ("number_line", ++_lines), ("building_id", buildingId), ("building_sum", buildingSum),
            ("claim_group_id", (object)groupId ?? DBNull.Value), ("include", true), ("is_archive", false));
        return claimId;
    }

    [Fact]
    public void Repayment_by_building_writes_one_numbered_record_per_claim_or_group()
    {
        Guid manprocId = Guid.NewGuid(), buildingId = Guid.NewGuid(), registryId = Guid.NewGuid(), groupId = Guid.NewGuid();
        _db.Insert("ManagerProcedure", ("manproc_id", manprocId));
        _db.Insert("Building", ("building_id", buildingId), ("manproc_id", manprocId), ("name", "Дом 1"));
        _db.Insert("CreditorRegistry", ("registry_id", registryId), ("root_id", registryId), ("manproc_id", manprocId), ("building_id", buildingId), ("queue", 3));
        var single = new[] { Claim(registryId, buildingId, 100m), Claim(registryId, buildingId, 200m) };
        Claim(registryId, buildingId, 300m, groupId);
        Claim(registryId, buildingId, 300m, groupId);

        using (var conn = _db.Open())
        {
            var bo = new BuildingMassRepaymentBO(conn, manprocId);
            Assert.Equal(3, bo.GetClaimsCountOfBuilding(buildingId));
            bo.CreateBuildingRepaymentsByBuildingId(buildingId, new CreditorClaimHistory { DatePaid = new DateTime(2024, 5, 1), Comment = "п/п 7" });

            using (var command = new NpgsqlCommand("SELECT H.number_line, H.sum_paid, H.comment FROM CreditorClaimHistory H ORDER BY H.number_line", conn))
            using (var reader = command.ExecuteReader())
            {
                var rows = Enumerable.Range(0, 3).Select(_ => { Assert.True(reader.Read()); return (Line: reader.GetInt32(0), Sum: reader.GetDecimal(1), Comment: reader.GetString(2)); }).ToList();
                Assert.False(reader.Read());
                Assert.Equal(new[] { 1, 2, 3 }, rows.Select(r => r.Line));
                Assert.Equal(new[] { 100m, 200m, 300m }, rows.Select(r => r.Sum).OrderBy(s => s));
                Assert.All(rows, r => Assert.Equal("п/п 7", r.Comment));
            }
            Assert.Empty(new BuildingMassRepaymentBO(conn, manprocId).GetBuildings());
        }
    }
}
