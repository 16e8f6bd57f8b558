using System;
using GARTARO.Data.CS.LivingWage.Model;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using OBVEVO.Domain.Debtor.ReceivingPayments;
using Xunit;

/// <summary>
/// The mass living-wage repayment fills the payee of an account transfer from the debtor's account also when the
/// account's bank is not on file.
/// </summary>
public class MassiveLivingWageRepaymentHelperReceiverTests : IClassFixture<SchemaDatabase>
{
    readonly SchemaDatabase _db;

    public MassiveLivingWageRepaymentHelperReceiverTests(SchemaDatabase db) { _db = db; }

    [Fact]
    public void An_account_without_a_known_bank_still_gives_the_account_number()
    {
        Guid debtor = Guid.NewGuid();
        _db.Insert("Deptor", ("deptor_id", debtor), ("name", "Иванов Иван Иванович"), ("last_name", "Иванов"), ("first_name", "Иван"),
            ("middle_name", "Иванович"), ("transfer_living_wage_kind", (int)TransferKindEnum.PermissonFund), ("is_receive_living_wage", true),
            ("living_wage_account_group", 0), ("living_wage_requisites", "{}"));
        _db.Insert("DeptorAccount", ("deptor_account_id", Guid.NewGuid()), ("deptor_id", debtor), ("account_type", 1),
            ("account", "40817810099910004312"), ("account_contact_id", Guid.NewGuid()));

        using (var conn = _db.Open())
        {
            DB.g_Connection = conn;
            try
            {
                var receiver = new PaymentReceiverTabInfo().FillReceiverData(DeptorBO.GetById(debtor).Deptor[0]);

                Assert.Equal("40817810099910004312", receiver.AccountNumber);
            }
            finally
            {
                DB.g_Connection = null;
            }
        }
    }
}
