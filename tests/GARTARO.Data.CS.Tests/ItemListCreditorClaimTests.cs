using System;
using GARTARO.Data.CS.ItemListCreditorClaim.BO;
using GARTARO.Data.CS.ItemListCreditorClaim.Controllers;
using OBVEVO.Data;
using Xunit;

/// <summary>
/// The tab that links pledged property to creditors' claims shows only for the procedure types
/// that sell property or restructure debts; a user-defined type goes by the system type it is based on.
/// </summary>
public class ItemListCreditorClaimTests : IClassFixture<SchemaDatabase>
{
    readonly SchemaDatabase _db;

    public ItemListCreditorClaimTests(SchemaDatabase db) { _db = db; }

    [Fact]
    public void The_pledge_tab_shows_for_sale_and_restructuring_procedures_only()
    {
        Assert.True(ItemListCreditorClaimController.CheckAvailableForThisProcedure(DBCommon.GetGuid(DBCommon.ManagerProcedureType.DebtRestructuring)));
        Assert.True(ItemListCreditorClaimController.CheckAvailableForThisProcedure(DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization)));
        Assert.False(ItemListCreditorClaimController.CheckAvailableForThisProcedure(DBCommon.GetGuid(DBCommon.ManagerProcedureType.ObservationNew)));
        Assert.False(ItemListCreditorClaimController.CheckAvailableForThisProcedure(Guid.Empty));

        var own = Guid.NewGuid();
        _db.Insert("ProcedureList", ("procedure_id", own), ("shortname", "РИ*"),
            ("parent_id", DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization)));
        using (var conn = _db.Open())
        {
            DB.g_Connection = conn;
            try
            {
                Assert.True(ItemListCreditorClaimController.CheckAvailableForThisProcedure(own));
            }
            finally
            {
                DB.g_Connection = null;
            }
        }
    }

    [Fact]
    public void A_pledged_item_is_linked_to_a_claim_counted_and_unlinked()
    {
        Guid claim = Guid.NewGuid(), item = Guid.NewGuid();
        using (var conn = _db.Open())
        {
            DB.g_Connection = conn;
            try
            {
                ItemListCreditorClaimBO.CreateNewLinkBetweenClaimAndItem(claim, item);
                Assert.Equal(1, ItemListCreditorClaimBO.GetCountByClaimId(claim));
                ItemListCreditorClaimBO.DeleteLinkBetweenClaimAndItem(claim, item);
                Assert.Equal(0, ItemListCreditorClaimBO.GetCountByClaimId(claim));
            }
            finally
            {
                DB.g_Connection = null;
            }
        }
    }
}
