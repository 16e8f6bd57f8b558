using GARTARO.Data.CS.Managers.ManagerAccount.Models;
using Xunit;

/// <summary>The manager's bank-account form is filled from the stored account, the bank's OGRN included.</summary>
public class ManagerAccountHelperOgrnTests
{
    [Fact]
    public void The_edit_model_keeps_the_stored_bank_ogrn()
    {
        var model = ManagerAccountHelper.ConstructManagerAccountModel(new ManagerBankAccount { AccountNumberAU = "40702810", BankOGRN = "1027700132195" });

        Assert.Equal("1027700132195", model.BankOGRN);
    }
}
