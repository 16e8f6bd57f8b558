using System;
using System.Linq;
using System.Windows.Forms;
using App.Contacts;
using DataAccess;
using GARTARO.Data.CS.ImportBankStatement.Model;
using Npgsql;
using Xunit;

/// <summary>
/// A bank statement in the 1C client-bank exchange format is read for the debtor's account it names, its income from a
/// known payer is registered as the income transaction of that account's accounting group, as the import window does.
/// </summary>
public class BankStatementImportTests : IClassFixture<SchemaDatabase>
{
    readonly SchemaDatabase _db;

    public BankStatementImportTests(SchemaDatabase db) { _db = db; }

    sealed class Bridge : IBankStatementBridge
    {
        public void OpenContactFormReadOnly(Guid contactId, Form owner = null) { }
        public Guid OpenContactForm() => Guid.Empty;
        public bool IsEnterprise() => false;
    }

    [Fact]
    public void An_income_from_a_known_payer_is_registered_on_the_statements_account()
    {
        Guid procedure = Guid.NewGuid(), debtor = Guid.NewGuid(), bank = Guid.NewGuid(), payer = Guid.NewGuid(),
            debtorAccount = Guid.NewGuid(), account = Guid.NewGuid(), user = Guid.NewGuid();
        _db.Insert("Deptor", ("deptor_id", debtor), ("name", "ООО Ромашка"));
        _db.Insert("ManagerProcedure", ("manproc_id", procedure), ("deptor_id", debtor));
        _db.Insert("Contact", ("contact_id", bank), ("type_id", Guid.Parse("00000006-0000-0000-0000-000000000000")), ("lastname", "ПАО Банк"));
        _db.Insert("Contact", ("contact_id", payer), ("type_id", Guid.Parse("00000003-0000-0000-0000-000000000000")), ("lastname", "ООО Покупатель"), ("inn", "7701000001"));
        _db.Insert("DeptorAccount", ("deptor_account_id", debtorAccount), ("deptor_id", debtor), ("account_contact_id", bank),
            ("account", "40702810000000000001"), ("account_type", 1L), ("is_close", false), ("is_active", true));
        _db.Insert("Account", ("account_id", account), ("manproc_id", procedure), ("account_group", 1), ("account_name", "Основной счёт"));
        const string statement = "1CClientBankExchange\nСекцияРасчСчет\nРасчСчет=40702810000000000001\nКонецРасчСчет\n" +
            "СекцияДокумент=Платежное поручение\nНомер=15\nДата=10.03.2024\nСумма=1500,50\nПлательщик=ООО Покупатель\nПлательщикИНН=7701000001\n" +
            "ПлательщикСчет=40702810900000000099\nПолучательСчет=40702810000000000001\nДатаПоступило=11.03.2024\nНазначениеПлатежа=Оплата по договору 7\nКонецДокумента\nКонецФайла\n";

        using (var conn = _db.Open())
        {
            var importer = new App.DataExchange.BankStatementImporter(new BankStatementImport.BankStatementImporter(conn, procedure, user), procedure, new Bridge());
            importer.LoadStatementFromContent(statement);
            var income = importer.OperationsList.Single();
            Assert.True(income.IsIncome);
            Assert.Equal(JoinIssueKind.IncomeWithoutCategory, income.Status);

            income.SelectedAction = OperationActions.AddNewOperation;
            income.Category = "Выручка";
            var statementAccount = importer.DebtorAccounts.Single(a => a.PaymentAccount == importer.AccountNumber);
            Assert.Equal(account, statementAccount.AccountId);
            new StatementOperationImporter(conn, procedure, user, false).ImportOperations(importer.OperationsList, statementAccount);
        }

        using (var conn = _db.Open())
        using (var cmd = new NpgsqlCommand("SELECT amount, docnum, payer, deptor_account_id, category, transaction_type FROM AccountTransaction WHERE account_id = @a", conn))
        {
            cmd.Parameters.AddWithValue("a", account);
            using (var r = cmd.ExecuteReader())
            {
                Assert.True(r.Read());
                Assert.Equal(1500.50m, r.GetDecimal(0));
                Assert.Equal("15", r.GetString(1));
                Assert.Equal("ООО Покупатель", r.GetString(2));
                Assert.Equal(debtorAccount, r.GetGuid(3));
                Assert.Equal("Выручка", r.GetString(4));
                Assert.Equal(1, r.GetInt32(5));
                Assert.False(r.Read());
            }
        }
    }
    [Fact]
    public void A_confirmed_row_splitting_part_of_a_claim_payment_gives_the_old_history_row_the_moved_sum_back()
    {
        Guid procedure = Guid.NewGuid(), account = Guid.NewGuid(), registry = Guid.NewGuid(), claim = Guid.NewGuid(),
            outcome = Guid.NewGuid(), hist = Guid.NewGuid();
        _db.Insert("Account", ("account_id", account), ("manproc_id", procedure), ("account_group", 1), ("account_name", "Основной счёт"));
        _db.Insert("CreditorRegistry", ("registry_id", registry), ("manproc_id", procedure), ("queue", 11));
        _db.Insert("CreditorClaim", ("claim_id", claim), ("registry_id", registry), ("claim_sum", 1000m), ("transaction_id", outcome));
        _db.Insert("AccountTransaction", ("transaction_id", outcome), ("account_id", account), ("amount", -500m),
            ("transaction_type", 2), ("cur_claim_id", claim));
        // The expense of 500 pays the claim of 1000, leaving 500.
        _db.Insert("CreditorClaimHistory", ("hist_id", hist), ("claim_id", claim), ("outcome_id", outcome), ("sum_paid", 500m), ("sum_rest", 500m));
        var row = new App.Contacts.BankStatementRow
        {
            Sum = 200m, PaymentDate = new DateTime(2024, 3, 11), DocDate = new DateTime(2024, 3, 10), Number = "16",
            SelectedAction = OperationActions.Confirmed, ConnectedOutcomeId = outcome, CurClaimId = claim, Category = "Текущие"
        };

        using (var conn = _db.Open())
            new StatementOperationImporter(conn, procedure, Guid.NewGuid(), false).ImportOperations(new[] { row }, new BankAccountInfo { AccountId = account });

        using (var conn = _db.Open())
        using (var cmd = new NpgsqlCommand("SELECT sum_paid, sum_rest FROM CreditorClaimHistory WHERE hist_id = @h", conn))
        {
            cmd.Parameters.AddWithValue("h", hist);
            using (var r = cmd.ExecuteReader())
            {
                Assert.True(r.Read());
                // 300 of the 500 stay on the old row, so 700 of the claim is left after it.
                Assert.Equal((300m, 700m), (r.GetDecimal(0), r.GetDecimal(1)));
            }
        }
    }
}
