using System;
using System.IO;
using System.Linq;
using GARTARO.PacketRequest.Core.Interfaces;
using GARTARO.PacketRequest.Data.Interfaces;
using GARTARO.PacketRequest.Factory;
using Moq;
using OBVEVO.Domain.PacketRequest;
using OBVEVO.Domain.PacketRequest.Settings;
using Xunit;

public class PacketRequestPagesTests
{
    /// <summary>
    /// The packet pages run with their bridges (Union/BankPacketRequestExternal as the factory builds them, over the
    /// controller that collects the content; the program's VB bridge and the data are mocks, as in PacketRequestTests):
    /// the debtor and spouse from GetContent are listed, and a setting ticked is saved through the program's bridge.
    /// </summary>
    [Theory]
    [InlineData("unionPacketRequest.index.html")]
    [InlineData("bankPacketRequest.index.html")]
    public void A_packet_page_lists_the_persons_of_the_content_and_saves_a_setting(string file)
    {
        var debtorId = PacketRequestTests.DebtorId;
        var debtor = new DebtorInfo();
        debtor.FullNames.Nominative = "Иванов Иван Иванович";
        debtor.ShortNames.Nominative = "Иванов И. И.";
        var wife = new SpouseInfo { PersonId = "1" };
        wife.FullNames.Nominative = "Иванова Мария Петровна";
        PacketRequestSettings saved = null;
        var templates = PacketRequestTests.Templates();
        Directory.CreateDirectory(Path.Combine(templates, "packetRequest", "bank"));
        var bridge = PacketRequestTests.Bridge(templates);
        bridge.Setup(b => b.GetLastMailOutInfo()).Returns(new LastMailOutInfo());
        bridge.Setup(b => b.GetMainBanks()).Returns(new BankOrganizationInfo[0]);
        bridge.Setup(b => b.SaveSettings(It.IsAny<PacketRequestSettings>())).Callback<PacketRequestSettings>(s => saved = s);
        var debtors = Mock.Of<IDebtorDAO<DebtorInfo>>(d => d.GetDebtorById(debtorId) == debtor);
        var managers = Mock.Of<IManagerDAO<ManagerInfo>>(d => d.GetManagerById(It.IsAny<Guid>()) == new ManagerInfo());
        var procedures = Mock.Of<IManagerProcedureDAO<ManagerProcedureInfo>>(d => d.GetManagerProcedureById(It.IsAny<Guid>()) == new ManagerProcedureInfo());
        var spouses = Mock.Of<ISpouseDAO<SpouseInfo>>(d => d.GetDebtorSpouses(debtorId) == new[] { wife });
        object external;
        if (file.StartsWith("union"))
        {
            var controller = PacketRequestFactory.CoreFactory.BuildUnionPacketRequestController(debtors, managers, procedures, spouses, null,
                Mock.Of<IRelativePersonDAO<ChildInfo>>(), null, bridge.Object);
            external = PacketRequestFactory.ExternalFactory.BuildUnionPacketRequestExternal(controller, (IPacketRequestContentCollector<UnionPacketRequestInfo>)controller);
        }
        else
        {
            var controller = PacketRequestFactory.CoreFactory.BuildBankPacketRequestController(debtors, managers, procedures, spouses, null,
                Mock.Of<IDebtorAccountDAO<AccountRequisitesInfo>>(), null, bridge.Object);
            external = PacketRequestFactory.ExternalFactory.BuildBankPacketRequestExternal(controller, (IPacketRequestContentCollector<BankPacketRequestInfo>)controller);
        }

        using (var page = new PageScript(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "html", "Forms", file), external, true))
        {
            var persons = page.Run("document.getElementById('persons').textContent");
            Assert.Contains("Иванов Иван Иванович", persons);
            Assert.Contains("Иванова Мария Петровна", persons);
            page.Run("document.getElementById('isAttachCourtAct').checked = true");
            page.Press("Сохранить настройки");
        }

        Assert.True(saved.IsAttachCourtAct);
    }
}
