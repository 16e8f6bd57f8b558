using System;
using System.Linq;
using GARTARO.Data.CS.ImportBankAccount;
using GARTARO.Data.CS.ImportBankAccount.Validation;
using OBVEVO.Data;
using Xunit;

/// <summary>
/// The debtor accounts tab imports accounts pasted from a spreadsheet: the banks are looked up by name, and the
/// accounts are sorted by what their check finds; only the valid ones are taken, unknown statuses become open.
/// </summary>
public class ImportDebtorAccountsTests : IClassFixture<SchemaDatabase>
{
    readonly SchemaDatabase _db;

    public ImportDebtorAccountsTests(SchemaDatabase db) { _db = db; }

    [Fact]
    public void Pasted_accounts_are_sorted_by_their_bank_number_and_status()
    {
        var bank = Guid.NewGuid();
        _db.Insert("Contact", ("contact_id", bank), ("type_id", DBCommon.GetGuid(DBCommon.ContactType.Bank)), ("lastname", "ПАО Банк Тест"),
            ("shortname", "ПАО Банк Тест"), ("firstname", "044525225"), ("middlename", ""), ("inn", "7707083893"), ("ogrn", ""), ("kpp", ""),
            ("director", ""), ("post_index", ""), ("country", ""), ("region1", ""), ("city", ""), ("a_address", ""),
            ("post_index2", ""), ("country2", ""), ("region2", ""), ("city2", ""), ("a_address2", ""));
        var known = new DeptorAccountDS();
        var row = known.DeptorAccount.NewDeptorAccountRow();
        row.deptor_account_id = Guid.NewGuid();
        row.account = "40817810000000000001";
        known.DeptorAccount.AddDeptorAccountRow(row);

        string pasted = "Наименование банка\tНомер счета (вклада)\tДата открытия\tДата закрытия\tВид счета\tСостояние счета\r\n" +
            "ПАО Банк Тест\t40817810000000000002\t01.02.2020\t\tТекущий\tОткрыт\r\n" +
            "ПАО Банк Тест\t40817810000000000001\t01.02.2020\t\tТекущий\tОткрыт\r\n" +
            "Банк, которого нет\t40817810000000000003\t01.02.2020\t\tТекущий\tОткрыт\r\n" +
            "ПАО Банк Тест\t40817810000000000004\t01.02.2020\t\tТекущий\tнепонятно\r\n";
        using (var conn = _db.Open())
        {
            DB.g_Connection = conn;
            try
            {
                var accounts = new ImportAccountsFromBufferExcel().Import(pasted).ToArray();
                new BankRecognition("http://127.0.0.1:9").RecognizeAndFillBanks(accounts);
                var sorted = new DebtorAccountSortedByValidationCollection(known, accounts);

                Assert.Equal(new[] { 2, 3, 4, 5 }, accounts.Select(a => a.LineNumber));
                Assert.True(sorted.HasInvalidData);
                Assert.Equal(new[] { "40817810000000000002" }, sorted[ValidationStatus.Valid].Select(a => a.BankAccountNumber));
                Assert.Equal(new[] { "40817810000000000001" }, sorted[ValidationStatus.AccountAddedEarly].Select(a => a.BankAccountNumber));
                Assert.Equal(new[] { "40817810000000000003" }, sorted[ValidationStatus.BankNotFound].Select(a => a.BankAccountNumber));
                Assert.Equal(bank.ToString(), sorted[ValidationStatus.Valid].Single().MainBank.ContactId);

                DebtorAccountValidationHelper.PrepareUnknownStatuses(sorted);
                sorted.UpdateStatuses();
                Assert.Equal(new[] { "40817810000000000002", "40817810000000000004" }, sorted[ValidationStatus.Valid].Select(a => a.BankAccountNumber));
                Assert.Equal("непонятно", sorted[ValidationStatus.Valid].Last().Notes);
            }
            finally
            {
                DB.g_Connection = null;
            }
        }
    }

    [Fact]
    public void A_liquidated_bank_account_without_a_close_date_is_imported_as_closed()
    {
        var accounts = new ImportAccountsFromBufferExcel().Import("ПАО Банк Тест\t40817810000000000005\t01.02.2020\t\tТекущий\tв ликвидированном банке\r\n").ToArray();
        accounts[0].MainBank.ContactId = Guid.NewGuid().ToString();
        var sorted = new DebtorAccountSortedByValidationCollection(new DeptorAccountDS(), accounts);
        Assert.Equal(accounts, sorted[ValidationStatus.CloseDateIsMissing]);

        DebtorAccountValidationHelper.PrepareLiquidatedBankStatuses(sorted);
        sorted.UpdateStatuses();
        var account = Assert.Single(sorted[ValidationStatus.Valid]);
        Assert.Equal("Закрыт", account.BankAccountStatus);
        Assert.Equal("в ликвидированном банке", account.Notes);
    }
}
