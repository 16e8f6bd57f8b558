using System;
using System.Collections.Generic;
using System.Linq;
using GARTARO.Data.CS;
using OBVEVO.Domain.MassPayment;
using Xunit;

/// <summary>
/// A mass repayment (MassPaymentBO over MassPaymentDao): the procedure's unpaid register claims are
/// listed with their rest, a repayment is written to the claim's history, and the rest that the
/// list then shows is smaller by it; a repayment above the rest is refused.
/// </summary>
public class MassPaymentTests : IClassFixture<SchemaDatabase>
{
    readonly SchemaDatabase _db;

    public MassPaymentTests(SchemaDatabase db) { _db = db; }

    [Fact]
    public void A_repayment_lowers_the_rest_the_claim_list_shows()
    {
        Guid manprocId = Guid.NewGuid(), managerId = Guid.NewGuid(), debtorId = Guid.NewGuid();
        Guid contactId = Guid.NewGuid(), registryId = Guid.NewGuid(), claimId = Guid.NewGuid();
        _db.Insert("Manager", ("manager_id", managerId), ("lastname", "Петров"), ("firstname", "Пётр"), ("middlename", "Петрович"), ("inn", "770000000001"));
        _db.Insert("Deptor", ("deptor_id", debtorId), ("name", "ООО Должник"));
        _db.Insert("ManagerProcedure", ("manproc_id", manprocId), ("manager_id", managerId), ("deptor_id", debtorId));
        _db.Insert("Account", ("account_id", Guid.NewGuid()), ("manproc_id", manprocId), ("account_name", "Собственные средства АУ"), ("account_group", 0));
        _db.Insert("Contact", ("contact_id", contactId), ("lastname", "ООО Кредитор"));
        _db.Insert("CreditorRegistry", ("registry_id", registryId), ("root_id", registryId), ("manproc_id", manprocId), ("contact_id", contactId), ("queue", 3), ("part", 2));
        _db.Insert("CreditorClaim", ("claim_id", claimId), ("root_id", claimId), ("registry_id", registryId), ("claim_sum", 1000m),
            ("include", true), ("is_archive", false), ("date_in", new DateTime(2024, 1, 10)));

        using (var conn = _db.Open())
        {
            var bo = new MassPaymentBO(conn, manprocId);
            var claim = bo.GetClaimsByCreditors(manprocId).Single();
            Assert.Equal(1000m, claim.ClaimRest);
            Assert.Equal("ООО Кредитор", claim.CreditorName);

            claim.WillBeRepaid = 300m;
            bo.AddClaimPayments(new MassRepaymentInfo { RepaymentDate = new DateTime(2024, 3, 1), Claims = new List<MassPaymentClaimInfo> { claim } }, manprocId);

            claim = bo.GetClaimsByCreditors(manprocId).Single();
            Assert.Equal(700m, claim.ClaimRest);
            Assert.Equal(700m, bo.GetUnPaidClaimSum(manprocId));

            claim.WillBeRepaid = 800m;
            Assert.Throws<InvalidOperationException>(() => bo.AddClaimPayments(new MassRepaymentInfo { RepaymentDate = new DateTime(2024, 3, 2), Claims = new List<MassPaymentClaimInfo> { claim } }, manprocId));
        }
    }
}
