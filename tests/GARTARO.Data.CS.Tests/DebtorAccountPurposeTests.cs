using System;
using System.Linq;
using AccountActions;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using Xunit;

/// <summary>
/// A debtor account's purpose, written under DBCommon.AccountTypeEnum's name (as the program's forms write it), is
/// read back by 032's debtor accounts tab under the same purpose, and the bank-statement import finds the pledge and
/// deposits accounts by their accounting groups.
/// </summary>
public class DebtorAccountPurposeTests : IClassFixture<SchemaDatabase>
{
    readonly SchemaDatabase _db;

    public DebtorAccountPurposeTests(SchemaDatabase db) { _db = db; }

    [Fact]
    public void Each_purpose_is_read_back_by_the_debtor_accounts_tab_under_its_name()
    {
        Guid procedure = Guid.NewGuid(), debtor = Guid.NewGuid(), bank = Guid.NewGuid();
        _db.Insert("Deptor", ("deptor_id", debtor), ("name", "ООО Ромашка"));
        _db.Insert("ManagerProcedure", ("manproc_id", procedure), ("deptor_id", debtor));
        _db.Insert("Contact", ("contact_id", bank), ("type_id", DBCommon.GetGuid(DBCommon.ContactType.Bank)), ("lastname", "ПАО Банк"));
        _db.Insert("Account", ("account_id", Guid.NewGuid()), ("manproc_id", procedure), ("account_group", (int)GARTARO.Domain.AccountingGroupsEnum.Makings), ("account_name", "Задатки"));
        _db.Insert("Account", ("account_id", Guid.NewGuid()), ("manproc_id", procedure), ("account_group", (int)GARTARO.Domain.AccountingGroupsEnum.Mortgage), ("account_name", "Залоговый"));
        var purposes = new[]
        {
            (DBCommon.AccountTypeEnum.Main, "Основной"), (DBCommon.AccountTypeEnum.Earnest, "Задатки"), (DBCommon.AccountTypeEnum.Pledge, "Залоговый"),
            (DBCommon.AccountTypeEnum.RewardAU, "Вознаграждение АУ"), (DBCommon.AccountTypeEnum.ClaimsRepayments, "УТК"),
            (DBCommon.AccountTypeEnum.ConfiscatedBuilding, "Изъятое жильё")
        };
        using (var conn = _db.Open())
        {
            DB.g_Connection = conn;
            try
            {
                var ds = new DeptorAccountDS();
                foreach (var (purpose, label) in purposes)
                {
                    var row = DeptorAccountBO.NewDeptorAccountRow(ds);
                    row.deptor_id = debtor;
                    row.account_contact_id = bank;
                    row.account = label;
                    row.account_type = (int)purpose;
                    row.is_close = false;
                    ds.DeptorAccount.AddDeptorAccountRow(row);
                }
                DeptorAccountBO.Create(ds);

                foreach (var row in DeptorAccountBO.GetByDeptorId(debtor).DeptorAccount)
                {
                    var summary = new DebtorAccountsView.DebtorAccountSummary();
                    summary.SetAccountPurpose(row.account_type);
                    Assert.Equal(row.account, summary.AccountPurpose);
                }
                Assert.Equal(new[] { "Задатки", "Залоговый" },
                    DeptorAccountBO.GetNotClosedWithAppointByAccountGroupAndManprocId(procedure).DeptorAccount.Select(r => r.account).OrderBy(a => a));
            }
            finally
            {
                DB.g_Connection = null;
            }
        }
    }

    [Fact]
    public void A_new_account_dialog_starts_from_an_open_account_of_the_purpose_it_was_given()
    {
        using (var conn = _db.Open())
        {
            DB.g_Connection = conn;
            try
            {
                // As the account-group page and the mass payment do: a detached row of the debtor's accounts, its purpose set.
                var row = (DeptorAccountDS.DeptorAccountRow)DeptorAccountBO.GetByDeptorId(Guid.NewGuid()).DeptorAccount.NewRow();
                row.account_type = (int)DBCommon.AccountTypeEnum.Pledge;
                var account = GARTARO.Data.CS.Debtor.Model.DebtorAccountHelper.GetDebtorBankAccount(row);
                Assert.Equal("Открыт", account.BankAccountStatus);
                Assert.Equal(((int)DBCommon.AccountTypeEnum.Pledge).ToString(), account.BankAccountPurpose);
            }
            finally
            {
                DB.g_Connection = null;
            }
        }
    }
}
