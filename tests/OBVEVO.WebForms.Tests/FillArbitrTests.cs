using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Runtime.Serialization;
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
    /// <summary>
    /// The filing as 104's Arbitr module starts it: the controller's action list chains the court site's sign-in before
    /// the petition, each action's script takes the parameters the filing puts into the vault, and the sign-in goes on
    /// at the page that follows it (its second load).
    /// </summary>
    [Fact]
    public void PetitionActionSignsInFirstAndTakesTheFilingParameters()
    {
        // The constructor's first step; its second sets the browser's user agent through urlmon, a Windows library.
        var controller = (ArbitrActionController)FormatterServices.GetUninitializedObject(typeof(ArbitrActionController));
        controller.InitController("ActionConfigArbitr.xml");
        var chain = new ActionChain(controller.AvailableActions, controller.AvailableActions.GetActionByReadbleName("Заявление физического лица о его банкротстве."));
        Assert.Equal(new[] { "ArbitrAuth", "PhysicalBankruptcy" }, chain.Select(a => a.SystemName));

        ParamsVault.Instance.ClearVault();
        ParamsVault.Instance.AddData("ArbitrLogin", "ivanov");
        ParamsVault.Instance.AddData("ArbitrPassword", "secret");
        new FillArbitr(new ArbitrData { applicant = new Profile(), creditorsSection = new ArbitrCreditorsSection(), debtorsSection = new ArbitrDebtorsSection() }).AddData();
        ParamsVault.Instance.AddData("CourtName", "Арбитражный суд города Москвы");
        ParamsVault.Instance.AddData("SignerName", "Иванов Иван Иванович");
        foreach (var action in chain)
            Assert.All(action.ScriptParamsNames, name => Assert.True(ParamsVault.Instance.CheckExistParam(name), name));

        var signedIn = chain[0].rules.Single();
        Assert.False(Convert.ToBoolean(signedIn.Invoke()));
        Assert.True(Convert.ToBoolean(signedIn.Invoke()));
    }
}
