using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using GARTARO.PacketRequest.Core.Interfaces;
using GARTARO.PacketRequest.Data.Interfaces;
using GARTARO.PacketRequest.Factory;
using GARTARO.PacketRequest.Forms.Interfaces;
using GARTARO.WebView2Adapter;
using Moq;
using OBVEVO.Domain.Mails;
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
            external = PacketRequestFactory.ExternalFactory.BuildUnionPacketRequestExternal(controller, controller);
        }
        else
        {
            var controller = PacketRequestFactory.CoreFactory.BuildBankPacketRequestController(debtors, managers, procedures, spouses, null,
                Mock.Of<IDebtorAccountDAO<AccountRequisitesInfo>>(), null, bridge.Object);
            external = PacketRequestFactory.ExternalFactory.BuildBankPacketRequestExternal(controller, controller);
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

    /// <summary>
    /// «В исходящие» on the union page: each chosen request's letter and outgoing row carry the next number after the
    /// procedure's last one (the bridge's GetLastMailOutInfo) behind the procedure's mask, and the row's recipient. The
    /// form's later answers (TemplateExists, GetRequestTemplate) reach the page as its WebView2 container writes them.
    /// </summary>
    [Fact]
    public void The_union_page_numbers_its_letters_on_from_the_last_outgoing_number()
    {
        var debtor = new DebtorInfo();
        debtor.FullNames.Nominative = "Иванов Иван Иванович";
        debtor.ShortNames.Nominative = "Иванов И. И.";
        var procedure = new ManagerProcedureInfo();
        procedure.ProcedureTypeDeclension.Nominative = "Реализация имущества";
        var templates = PacketRequestTests.Templates();
        var folder = Directory.CreateDirectory(Path.Combine(templates, "packetRequest", "regulationOrg", "debtor", "RI")).FullName;
        File.WriteAllText(Path.Combine(folder, "zags_RI.html"), "<p>Запрос в ЗАГС</p>");
        File.WriteAllText(Path.Combine(folder, "egrn_RI.html"), "<p>Запрос в ЕГРН</p>");
        var sent = new List<MailOutInfo>();
        var bridge = PacketRequestTests.Bridge(templates);
        bridge.Setup(b => b.GetLastMailOutInfo()).Returns(new LastMailOutInfo { LastNumber = 14 });
        bridge.Setup(b => b.CreatePacketRequestMailOut(It.IsAny<MailOutInfo[]>())).Callback<MailOutInfo[]>(sent.AddRange);
        var controller = PacketRequestFactory.CoreFactory.BuildUnionPacketRequestController(
            Mock.Of<IDebtorDAO<DebtorInfo>>(d => d.GetDebtorById(PacketRequestTests.DebtorId) == debtor),
            Mock.Of<IManagerDAO<ManagerInfo>>(d => d.GetManagerById(It.IsAny<Guid>()) == new ManagerInfo()),
            Mock.Of<IManagerProcedureDAO<ManagerProcedureInfo>>(d => d.GetManagerProcedureById(It.IsAny<Guid>()) == procedure && d.GetMailOutMask(It.IsAny<Guid>()) == "Р-"),
            Mock.Of<ISpouseDAO<SpouseInfo>>(), null, Mock.Of<IRelativePersonDAO<ChildInfo>>(), Mock.Of<IRequestSettingsDAO<RequestSetting>>(), bridge.Object);
        var external = PacketRequestFactory.ExternalFactory.BuildUnionPacketRequestExternal(controller, controller);
        var answers = new BlockingCollection<string>();
        var view = new Mock<IWebForm>();
        view.Setup(v => v.InvokeSuccess(It.IsAny<Guid>(), It.IsAny<object>()))
            .Callback<Guid, object>((id, result) => answers.Add("window.externalObj.success(" + JavascriptCodeHelper.GetArgsString(id, result) + ")"));
        external.View = view.Object;

        using (var page = new PageScript(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "html", "Forms", "unionPacketRequest.index.html"), external, true))
        {
            void Answer(int count)
            {
                for (var i = 0; i < count; i++)
                {
                    Assert.True(answers.TryTake(out var script, 10000));
                    page.Run(script);
                }
            }
            page.Press("Подготовить запросы");
            Answer(4);
            page.Run("requests.forEach(function (r) { r.title.value = 'Орган ' + r.request.type; })");
            page.Press("В исходящие");
            Answer(2);

            var letters = page.Run("requests.map(function (r) { return r.request.document; }).join()");
            Assert.Contains("Исх. № Р-15 от", letters);
            Assert.Contains("Исх. № Р-16 от", letters);
        }

        Assert.Equal(new[] { "Р-15", "Р-16" }, sent.Select(m => m.MailNumber).OrderBy(n => n));
        Assert.All(sent, m => Assert.Equal("Орган " + (m.RequestType == RequestTypeEnum.RegistryOffice ? "zags" : "egrn"), m.RecipientName));
    }
}
