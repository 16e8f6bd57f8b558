using System.Collections.Generic;
using Interop.Arbitr;
using Newtonsoft.Json.Linq;
using OBVEVO.Interop;
using OBVEVO.WebForms.Forms.Menu.BankruptcyPetitionPhysical;
using OBVEVO.WebForms.Forms.Menu.BankruptcyPetitionPhysical.Serialization;
using OBVEVO.WebForms.Forms.Menu.BankruptcyPetitionPhysical.Serialization.Arbitr;
using Xunit;

/// <summary>
/// The citizen's petition as the court's filing form gets it: the applicant and the creditors' and debtors'
/// sections go into the parameters the form's script reads.
/// </summary>
public class FillArbitrTests
{
    [Fact]
    public void PetitionSectionsReachTheFilingParameters()
    {
        var data = new ArbitrData
        {
            applicant = new Profile { last_name = "Иванов", first_name = "Пётр" },
            creditorsSection = new ArbitrCreditorsSection { creditors = new List<ArbitrCreditorMonetary>() },
            debtorsSection = new ArbitrDebtorsSection { debtors = new List<ArbitrDebtorMonetary>() },
        };
        ParamsVault.Instance.ClearVault();

        IArbitrActions actions = new FillArbitr(data);
        actions.AddData();

        Assert.Equal("Иванов", (string)JObject.Parse((string)ParamsVault.Instance.GetParamByName("person").value)["last_name"]);
        Assert.NotNull(JObject.Parse((string)ParamsVault.Instance.GetParamByName("creditors").value)["creditors"]);
        Assert.NotNull(JObject.Parse((string)ParamsVault.Instance.GetParamByName("debtors").value)["debtors"]);
    }
}
