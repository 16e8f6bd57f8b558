using System;
using OBVEVO.Data;
using Xunit;

/// <summary>
/// The report's payouts to the debtor list the living-wage payments made by the report date; a payment
/// without a date does not empty the list.
/// </summary>
public class LivingWagePayoutsTests : IClassFixture<SchemaDatabase>
{
    readonly SchemaDatabase _db;

    public LivingWagePayoutsTests(SchemaDatabase db) { _db = db; }

    [Fact]
    public void A_payout_without_a_date_leaves_the_dated_payouts_listed()
    {
        var manproc = _db.Procedure(Guid.NewGuid(), "Иванов Иван Иванович", 10);
        var account = Guid.NewGuid();
        _db.Insert("Account", ("account_id", account), ("manproc_id", manproc));
        foreach (var date in new DateTime?[] { new DateTime(2024, 4, 10), null })
            _db.Insert("AccountTransaction", ("transaction_id", Guid.NewGuid()), ("account_id", account), ("transaction_type", 2),
                ("category", "Выплата прожиточного минимума"), ("amount", -1500m), ("payment_date", date));

        using (var conn = _db.Open())
        {
            DB.g_Connection = conn;
            try
            {
                var payout = Assert.Single(App.Procedures.LivingWagePayouts.BuildPayouts(manproc, new DateTime(2024, 12, 31)));
                Assert.Equal(new DateTime(2024, 4, 10).ToShortDateString(), payout.Дата);
            }
            finally
            {
                DB.g_Connection = null;
            }
        }
    }
}
