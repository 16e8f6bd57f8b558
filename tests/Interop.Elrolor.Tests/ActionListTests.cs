using System.Linq;
using Interop.Elrolor;
using Xunit;

/// <summary>
/// The EFRSB action lists embedded in Interop.Elrolor, opened by name as 104's Elrolor module opens them;
/// the site's address is the test's FedresursUrl setting (App.config).
/// </summary>
public class ActionListTests
{
    const string SignIn = "Вход на сайт ЕФРСБ от имени пользователя";

    [Fact]
    public void SignInOpensTheSitesSignInPage()
    {
        var controller = new ElrolorActionController("ActionConfigNew.xml");
        FormElrolorPostMessage form = controller.OpenFormWithAction(SignIn);
        try
        {
            ElrolorAction action = form.Controller.CurrentActionChain.CurrentAction;
            Assert.Equal("LoginNew", action.SystemName);
            Assert.Equal("http://localhost:8086/Login.aspx", action.UrlForProcess);
        }
        finally { form.Close(); }
    }

    [Fact]
    public void EachMessageChainStartsWithTheSignInAndNamesOnlyListedActions()
    {
        foreach (string config in new[] { "ActionConfig.xml", "ActionConfigNew.xml", "ActionConfigPhysicalNew.xml" })
        {
            var actions = new ElrolorActionController(config).AvailableActions;
            foreach (string name in actions.GetReadbleNames())
            {
                var chain = new ElrolorActionChain(actions, actions.GetActionByReadbleName(name));
                Assert.DoesNotContain(null, chain);
                Assert.Equal(SignIn, chain[0].ReadbleName);
                Assert.All(chain, a => Assert.StartsWith("http://localhost:8086/", a.CheckUrl ?? a.UrlForProcess));
            }
            Assert.Contains("Сообщение о результатах проведения собрания участников строительства", actions.GetReadbleNames());
        }
    }
}
