using GARTARO.Data.CS.Managers.ManagerAccount.Models;
using Xunit;

namespace GARTARO.Data.CS.Tests
{
    /// <summary>The manager's card shows the stored bank account as its link text.</summary>
    public class ManagerAccountTests
    {
        [Fact]
        public void LinkTextPrefersTheBranchAndFallsBackToThePrompt()
        {
            Assert.Equal("р/с 40702810, Филиал 1",
                ManagerAccountHelper.GetDisplayTextForManagerBankAccount("{\"accountNumberAU\":\"40702810\",\"bankMainName\":\"Банк\",\"bankBranchName\":\"Филиал 1\"}"));
            Assert.Equal("р/с 40702810, Банк",
                ManagerAccountHelper.GetDisplayTextForManagerBankAccount("{\"accountNumberAU\":\"40702810\",\"bankMainName\":\"Банк\"}"));
            Assert.Equal("кликните, чтобы указать", ManagerAccountHelper.GetDisplayTextForManagerBankAccount("{}"));
            Assert.Equal("кликните, чтобы указать", ManagerAccountHelper.GetDisplayTextForManagerBankAccount("not json"));
        }
    }
}
