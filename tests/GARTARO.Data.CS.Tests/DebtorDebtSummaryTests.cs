using System.Net;
using GARTARO.Data.CS.DebitorDebt.Reports;
using OBVEVO.Data;
using Xunit;

/// <summary>
/// The receivables' summary analysis (the estate section's export) names the company debtor with its
/// main activity code and lists each receivable with its debtor's INN, or says it has none.
/// </summary>
public class DebtorDebtSummaryTests
{
    [Fact]
    public void Company_debtor_header_and_one_row_per_receivable()
    {
        var debtors = new DeptorDS();
        var debtor = debtors.Deptor.NewDeptorRow();
        debtor.name = "ООО Ромашка";
        debtor.okved = 4711;
        debtor.fulladdress = "г. Москва";
        var debts = new DeptorsDebtDS();
        foreach (var (name, inn) in new[] { ("ООО Дебитор", "7701000000"), ("ИП Петров", "") })
        {
            var row = debts.DeptorsDebt.NewDeptorsDebtRow();
            row.ID = System.Guid.NewGuid();
            row.DebitorName = name;
            row.inn = inn;
            row.allow_send_to_mimelio = false;
            debts.DeptorsDebt.AddDeptorsDebtRow(row);
        }

        string html = DebtorDebtSummaryTableHtml.PrepareTable(debtor, debts);

        Assert.Contains("перед " + WebUtility.HtmlEncode("ООО Ромашка"), html);
        Assert.Contains("Основной ОКВЭД: 4711", html);
        Assert.Contains("ИНН: 7701000000", html);
        Assert.Contains(WebUtility.HtmlEncode("ИП Петров"), html);
        Assert.Contains("ИНН не указан", html);
    }
}
