using System.Linq;
using GARTARO.Data.CS.DebitorDebt.Forms;
using GARTARO.Data.CS.DebitorDebt.Model;
using OBVEVO.Data;
using Xunit;

/// <summary>
/// The debt deduction page starts from the sum already debited when no deductions are saved, and
/// the list the page confirms replaces the model.
/// </summary>
public class DebtDeductTests
{
    [Fact]
    public void Debited_sum_opens_as_one_deduction_and_the_page_list_replaces_it()
    {
        var ds = new DeptorsDebtDS();
        var row = ds.DeptorsDebt.NewDeptorsDebtRow();
        row.deduct_json = string.Empty;
        row.sum_debited = 1500;
        using (var form = new FormDebtDeduct(DebtDeductModel.GetDebtDeduct(row)))
        {
            Assert.Contains("\"totalAmount\":1500", form.GetData());

            form.OkForm("{\"deductList\":[{\"amount\":200},{\"amount\":300}]}");

            Assert.Equal(new[] { 200.0, 300.0 }, form.debtdeduct.DeductList.Select(d => d.Amount));
            Assert.Equal(500, form.debtdeduct.TotalAmount);
        }
    }
}
