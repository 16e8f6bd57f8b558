using System;
using GARTARO.Data.CS.LivingWage.Model;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using OBVEVO.Domain.Debtor;
using Xunit;

/// <summary>
/// The mass living-wage repayment pays a debtor his own living wage (a pensioner's when he is both employable and a
/// pensioner) and each dependent child's: in full, or half, or nothing, as the child's living-wage type says.
/// </summary>
public class MassiveLivingWageRepaymentTests : IClassFixture<SchemaDatabase>
{
    readonly SchemaDatabase _db;

    public MassiveLivingWageRepaymentTests(SchemaDatabase db) { _db = db; }

    [Fact]
    public void A_pensioner_gets_his_own_and_his_childrens_full_and_half_living_wages()
    {
        Guid debtor = Guid.NewGuid(), manproc = Guid.NewGuid();
        _db.Insert("Deptor", ("deptor_id", debtor), ("name", "Иванов Иван Иванович"), ("region1", "Москва"), ("json", "{}"),
            ("is_employable", true), ("is_pensioner", true), ("is_confirmed_living_wage", false), ("use_fact_region_for_living_wage", false));
        foreach (short livingWageType in new short[] { 0, 1, 2 })
        {
            _db.Insert("debtors_family", ("id", Guid.NewGuid()), ("debtor_id", debtor), ("relationship", (short)1),
                ("is_dependent", true), ("living_wage_type", livingWageType));
        }
        using (var conn = _db.Open())
        {
            DB.g_Connection = conn;
            try
            {
                var row = DeptorBO.GetById(debtor).Deptor[0];
                var info = row.GetDebtorLivingWageInfo(manproc, 15000m, 12000m, 16000m);

                Assert.Equal(EmployeeStatus.Pensioner, info.EmployeeStatus);
                Assert.Equal(12000m, info.DebtorLivingWageSum);
                Assert.Equal(22500m, info.DependentLivingWageSum);
                Assert.Equal(34500m, info.PaymentSum);
                Assert.Equal("Москва", info.Region);
            }
            finally
            {
                DB.g_Connection = null;
            }
        }
    }
}
