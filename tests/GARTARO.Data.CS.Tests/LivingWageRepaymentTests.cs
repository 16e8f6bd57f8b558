using System;
using GARTARO.Data.CS.LivingWage.Data;
using Xunit;

/// <summary>
/// The mass living-wage repayment window lists the debtors who receive the living wage and have no
/// living-wage payment in the chosen month yet.
/// </summary>
public class LivingWageRepaymentTests : IClassFixture<SchemaDatabase>
{
    readonly SchemaDatabase _db;

    public LivingWageRepaymentTests(SchemaDatabase db) { _db = db; }

    Guid Debtor(string fullname, Guid manager, string procedure = "0000000A-0000-0000-0000-000000000000")
    {
        Guid debtor = Guid.NewGuid(), manproc = Guid.NewGuid();
        _db.Insert("Deptor", ("deptor_id", debtor), ("fullname", fullname), ("category", "Физическое лицо"),
            ("is_receive_living_wage", true));
        _db.Insert("ManagerProcedure", ("manproc_id", manproc), ("manager_id", manager), ("deptor_id", debtor), ("closed", false),
            ("procedure_id", new Guid(procedure)), ("procedure_finish", new DateTime(2025, 12, 31)));
        _db.Insert("Account", ("account_id", debtor), ("manproc_id", manproc));
        return debtor;
    }

    [Fact]
    public void Debtors_already_paid_in_the_month_are_not_listed()
    {
        var manager = Guid.NewGuid();
        var unpaid = Debtor("Иванов Иван Иванович", manager);
        var paid = Debtor("Петров Пётр Петрович", manager);
        _db.Insert("AccountTransaction", ("transaction_id", Guid.NewGuid()), ("account_id", paid),
            ("category", "Выплата прожиточного минимума"), ("payment_date", new DateTime(2025, 3, 10)));
        DateTime start = new DateTime(2025, 3, 1), end = new DateTime(2025, 3, 31);

        using (var conn = _db.Open())
        {
            var dao = MassiveLivingWageRepaymentDAOFactory.Create(conn);
            var page = dao.GetDebtorsWithoutLivingWageRepayments(10, 1, null, manager, start, end);

            Assert.Single(page.Deptor);
            Assert.Equal(unpaid, page.Deptor[0].deptor_id);
            Assert.Equal(1, dao.GetResultCount(null, manager, start, end));
            Assert.Equal(0, dao.GetResultCount("Петров", manager, start, end));
        }
    }

    [Fact]
    public void A_debtor_paid_under_another_procedure_type_is_neither_listed_nor_counted()
    {
        var manager = Guid.NewGuid();
        var paid = Debtor("Сидоров Сидор Сидорович", manager, "00000001-0000-0000-0000-000000000000");
        _db.Insert("AccountTransaction", ("transaction_id", Guid.NewGuid()), ("account_id", paid),
            ("category", "Выплата прожиточного минимума"), ("payment_date", new DateTime(2025, 3, 10)));
        DateTime start = new DateTime(2025, 3, 1), end = new DateTime(2025, 3, 31);

        using (var conn = _db.Open())
        {
            var dao = MassiveLivingWageRepaymentDAOFactory.Create(conn);
            Assert.Empty(dao.GetDebtorsWithoutLivingWageRepayments(10, 1, null, manager, start, end).Deptor);
            Assert.Equal(0, dao.GetResultCount(null, manager, start, end));
        }
    }

    [Fact]
    public void A_debtor_with_two_open_procedures_takes_one_place_on_a_page()
    {
        var manager = Guid.NewGuid();
        var twice = Debtor("Алексеев Алексей Алексеевич", manager);
        var once = Debtor("Борисов Борис Борисович", manager);
        _db.Execute("UPDATE ManagerProcedure SET procedure_finish = '2025-06-30' WHERE deptor_id = @p0", once);
        _db.Insert("ManagerProcedure", ("manproc_id", Guid.NewGuid()), ("manager_id", manager), ("deptor_id", twice), ("closed", false),
            ("procedure_id", new Guid("00000009-0000-0000-0000-000000000000")), ("procedure_finish", new DateTime(2026, 1, 31)));
        DateTime start = new DateTime(2025, 3, 1), end = new DateTime(2025, 3, 31);

        using (var conn = _db.Open())
        {
            var dao = MassiveLivingWageRepaymentDAOFactory.Create(conn);
            Assert.Equal(2, dao.GetResultCount(null, manager, start, end));
            Assert.Equal(2, dao.GetDebtorsWithoutLivingWageRepayments(2, 1, null, manager, start, end).Deptor.Count);
        }
    }
}
