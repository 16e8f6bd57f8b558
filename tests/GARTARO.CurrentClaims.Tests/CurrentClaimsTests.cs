using System;
using System.Linq;
using GARTARO.CurrentClaims.Core.CreditorsSection.Controllers;
using Xunit;

public class CurrentClaimsTests : IClassFixture<SchemaDatabase>
{
    readonly SchemaDatabase _db;
    readonly Guid _manproc = Guid.NewGuid();
    Guid _registryQ3, _registryQ1;

    public CurrentClaimsTests(SchemaDatabase db)
    {
        _db = db;
        Guid Creditor(string lastname, string inn, short queue)
        {
            var contact = Guid.NewGuid();
            var registry = Guid.NewGuid();
            _db.Insert("Contact", ("contact_id", contact), ("lastname", lastname), ("inn", inn), ("type_id", new Guid("00000003-0000-0000-0000-000000000000")));
            _db.Insert("CreditorRegistry", ("registry_id", registry), ("contact_id", contact), ("manproc_id", _manproc), ("queue", queue),
                ("creditor_no", 1), ("number_line", 1), ("date_in", new DateTime(2024, 1, 10)));
            return registry;
        }
        Guid Claim(Guid registry, decimal sum, DateTime date)
        {
            var id = Guid.NewGuid();
            _db.Insert("CreditorClaim", ("claim_id", id), ("root_id", id), ("registry_id", registry), ("claim_sum", sum), ("claim_date", date), ("date_in", date));
            return id;
        }
        void Paid(Guid claim, decimal sum, DateTime date, bool? confirmed)
        {
            Guid? outcome = null;
            if (confirmed.HasValue)
            {
                outcome = Guid.NewGuid();
                _db.Insert("AccountTransaction", ("transaction_id", outcome.Value), ("outcome_is_confirmed", confirmed.Value));
            }
            _db.Insert("CreditorClaimHistory", ("hist_id", Guid.NewGuid()), ("claim_id", claim), ("sum_paid", sum), ("date_paid", date), ("outcome_id", outcome));
        }

        // Current claims of queue 3 (stored as 13): 1000 due, a claim dated next year is only planned.
        _registryQ3 = Creditor("ООО Тепло", "7701000001", 13);
        var claim = Claim(_registryQ3, 1000m, new DateTime(2024, 2, 1));
        Claim(_registryQ3, 500m, DateTime.Today.AddYears(1));
        Paid(claim, 200m, new DateTime(2024, 3, 1), true);               // confirmed payment
        Paid(claim, 133.333m, new DateTime(2024, 4, 1), false);          // paid, not yet confirmed
        Paid(claim, 50m, DateTime.Today.AddDays(10), true);              // confirmed, planned for later
        // Queue 1 (stored as 11) with a claim and no payment; a creditor without claims is not listed.
        _registryQ1 = Creditor("ИП Сидоров", "500100732259", 11);
        Claim(_registryQ1, 300m, new DateTime(2024, 2, 1));
        Creditor("АО Без требований", "7701000002", 12);
    }

    [Fact]
    public void Creditor_sums_split_paid_confirmed_and_planned_amounts()
    {
        using (var conn = _db.Open())
        {
            var list = new CurCreditorSectionController(conn).GetCreditorsList(_manproc).ToList();

            Assert.Equal(2, list.Count);
            var c = list.Single(x => x.RegistryId == _registryQ3);
            Assert.Equal(3, c.Queue);
            Assert.Equal(1000m, c.ClaimSum);
            Assert.Equal(500m, c.PlanningClaimSum);
            Assert.Equal(333.333m, c.PaidSum);
            Assert.Equal(200m, c.ConfirmedPaidSum);
            Assert.Equal(50m, c.PlanningPaidSum);
            Assert.Equal(50m, c.PlanningConfirmedPaidSum);
            Assert.Equal(666.667m, c.RestSum);
            Assert.Equal(800m, c.ConfirmedRestSum);
            Assert.Equal(33.33m, c.PaidPercents);
            Assert.Equal(66.67m, c.RestPercents);
            Assert.Equal(20m, c.ConfirmedPaidPercents);

            var unpaid = list.Single(x => x.RegistryId == _registryQ1);
            Assert.Equal(300m, unpaid.RestSum);
            Assert.Equal(100m, unpaid.RestPercents);
        }
    }

    [Fact]
    public void Queue_list_takes_the_stored_queue_code()
    {
        using (var conn = _db.Open())
        {
            var controller = new CurCreditorSectionController(conn);
            Assert.Equal(_registryQ1, Assert.Single(controller.GetCreditorsListByQueue(_manproc, 11)).RegistryId);
            Assert.Equal(_registryQ3, Assert.Single(controller.GetCreditorsListByQueue(_manproc, 13)).RegistryId);
        }
    }
}
