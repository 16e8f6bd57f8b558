using System;
using GARTARO.Data.CS.DebitorDebt.Forms;
using GARTARO.Domain.DebtorDebt;
using Newtonsoft.Json;
using Xunit;

/// <summary>
/// The debtor's own bankruptcy dialog, opened on a saved status, gives the same status and case
/// back on OK (the procedure introduced against the debtor is kept by its stored number).
/// </summary>
public class DebtorBankruptcyPropsTests
{
    [Fact]
    public void Saved_procedure_status_and_case_come_back_on_ok()
    {
        var saved = JsonConvert.SerializeObject(new DebitorBankruptcyData
        {
            BankruptStatus = "3", CaseNumber = "А40-1/2020", IncludeInRegistrySendDate = string.Empty, Notes = "n"
        });
        using (var form = new FormDebtorBankruptcyProps(saved, false, Guid.Empty, Guid.Empty, null, null, true, Guid.Empty))
        {
            form.btnOk_Click(null, EventArgs.Empty);

            var back = JsonConvert.DeserializeObject<DebitorBankruptcyData>(form.BankruptcyData);
            Assert.Equal("3", back.BankruptStatus);
            Assert.Equal("А40-1/2020", back.CaseNumber);
            Assert.Equal("n", back.Notes);
        }
    }
}
