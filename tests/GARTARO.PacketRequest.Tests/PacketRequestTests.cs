using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using GARTARO.PacketRequest.Core.Interfaces;
using GARTARO.PacketRequest.Core.RequestSettings;
using GARTARO.PacketRequest.Data.Interfaces;
using GARTARO.PacketRequest.Factory;
using Moq;
using OBVEVO.Domain.Address;
using OBVEVO.Domain.Mails;
using OBVEVO.Domain.PacketRequest;
using Xunit;

/// <summary>
/// Packet requests to authorities: the reply periods of each kind of request (table PacketRequestSettings),
/// the outgoing-mail records a union packet makes, and the letter template each request uses. The program's
/// bridge (VB PacketRequestBridge) is played by a mock; the data comes from a database made from the schema.
/// </summary>
public class PacketRequestTests
{
    internal static readonly Guid DebtorId = Guid.NewGuid();

    [Fact]
    public void Settings_list_every_request_kind_by_name_with_the_reply_period_stored_under_its_number()
    {
        using (var db = new SchemaDatabase())
        using (var conn = db.Open())
        {
            db.Insert("PacketRequestSettings", ("request_type", (short)14), ("calendar_days", (short)30));
            var controller = new RequestSettingsController(PacketRequestFactory.DataFactory.GetRequestSettingsDAO(conn), null, null);

            var content = controller.GetContent();
            Assert.Equal(29, content.Count);
            Assert.Equal(content.Select(s => s.DocumentName).OrderBy(n => n), content.Select(s => s.DocumentName));
            Assert.Equal(30, content.Single(s => s.DocumentName == "Запрос в ЕГРН").CalendarDays);
            Assert.All(content.Where(s => s.DocumentName != "Запрос в ЕГРН"), s => Assert.Equal(0, s.CalendarDays));
            Assert.Equal(new[] { RequestTypeEnum.RegistryOffice }, controller.GetContentBySearch("загс").Select(s => s.RequestType).ToArray());
        }
    }

    [Fact]
    public void Union_packet_mail_records_carry_the_request_number_recipient_report_sentence_and_reply_date()
    {
        var now = new DateTime(2024, 3, 1);
        var debtor = new DebtorInfo { Sex = true, INN = "772900000001", JuridicalAddress = new AddressModel { полныйАдрес = "Москва, ул. Мира, 1" } };
        debtor.FullNames.Nominative = "Иванов Иван Иванович";
        var wife = new SpouseInfo { IsCurrent = true, Sex = false };
        var sent = new List<MailOutInfo>();
        var bridge = Bridge(Templates());
        bridge.SetupGet(b => b.DateTimeNow).Returns(now);
        bridge.Setup(b => b.GetMeasureText(RequestTypeEnum.Debtor, "Иванов Иван Иванович", "Запрос должнику", MeasureReportType.None, true, false))
            .Returns("Направлен запрос должнику");
        bridge.Setup(b => b.CreatePacketRequestMailOut(It.IsAny<MailOutInfo[]>())).Callback<MailOutInfo[]>(sent.AddRange);
        var debtors = new Mock<IDebtorDAO<DebtorInfo>>();
        debtors.Setup(d => d.GetDebtorById(DebtorId)).Returns(debtor);

        using (var db = new SchemaDatabase())
        using (var conn = db.Open())
        {
            db.Insert("PacketRequestSettings", ("request_type", (short)14), ("calendar_days", (short)30));
            var controller = PacketRequestFactory.CoreFactory.BuildUnionPacketRequestController(debtors.Object, null, null, null, null, null,
                PacketRequestFactory.DataFactory.GetRequestSettingsDAO(conn), bridge.Object);
            controller.CreateMailOut(new[]
            {
                new RequestInfo { Type = "debtor", PersonList = new PersonInfo[] { debtor } },
                new RequestInfo { Type = "egrn", PersonList = new PersonInfo[] { debtor, wife },
                    Receivers = new[] { new ReceiverInfo { OrgInfo = new OrganizationInfo { Title = "Росреестр", Address = "Москва" } } } },
            });
        }

        Assert.Equal(2, sent.Count);
        var toDebtor = sent[0];
        Assert.Equal(13, (int)toDebtor.RequestType);
        Assert.Equal(("Иванов Иван Иванович", "Москва, ул. Мира, 1"), (toDebtor.RecipientName, toDebtor.RecipientAddress));
        Assert.Equal("Направлен запрос должнику", toDebtor.ReportString);
        Assert.True(toDebtor.IncludeReport);
        Assert.Equal(default(DateTime), toDebtor.ResponseWaitingDate);

        var toRosreestr = sent[1];
        Assert.Equal(14, (int)toRosreestr.RequestType);
        Assert.Equal("Запрос в ЕГРН по должнику и супруге", toRosreestr.DocumentName);
        Assert.Equal(MeasureReportType.DebtorAndSpouse, toRosreestr.MeasureReportType);
        Assert.Equal("Направлен запрос об имеющемся имуществе должника и его супруги в Росреестр", toRosreestr.ReportString);
        Assert.Equal(now.AddDays(30), toRosreestr.ResponseWaitingDate);
    }

    [Fact]
    public void Request_letter_is_the_template_of_its_recipient_persons_and_procedure_and_missing_ones_are_reported()
    {
        var root = Templates();
        File.WriteAllText(Path.Combine(root, "packetRequest", "regulationOrg", "child", "RI", "admin_RI_c.html"), "<p>Запрос в администрацию о ребенке</p>");
        var controller = PacketRequestFactory.CoreFactory.BuildUnionPacketRequestController(null, null, null, null, null, null, null, Bridge(root).Object);

        var aboutChild = new RequestInfo { Type = "admin", PersonList = new PersonInfo[] { new ChildInfo() } };
        Assert.Equal("<p>Запрос в администрацию о ребенке</p>", controller.GetRequestTemplate(aboutChild, "реализация имущества"));
        Assert.Null(controller.GetRequestTemplate(aboutChild, "реструктуризация долгов"));
        Assert.True(controller.TemplateExists(new ChildInfo(), "admin", "реализация имущества"));
        Assert.False(controller.TemplateExists(new SpouseInfo(), "admin", "реализация имущества"));
    }

    [Fact]
    public void A_request_reads_the_procedures_manager_with_his_account_at_the_posts_sending_service()
    {
        var managerId = Guid.NewGuid();
        ManagerInfo manager = null;
        var bridge = Bridge(Templates());
        bridge.SetupGet(b => b.ManagerId).Returns(managerId);
        bridge.Setup(b => b.CreateRegulationContact(It.IsAny<OrganizationInfo>(), "fns", It.IsAny<DebtorInfo>(), It.IsAny<ManagerInfo>(), true))
            .Callback<OrganizationInfo, string, DebtorInfo, ManagerInfo, bool>((o, t, d, m, s) => manager = m);

        using (var db = new SchemaDatabase())
        using (var conn = db.Open())
        {
            db.Insert("Manager", ("manager_id", managerId), ("lastname", "Петров"), ("firstname", "Пётр"), ("middlename", "Петрович"),
                ("rpss_api_id", "rpss-1"), ("rpss_api_token", "token"));
            db.Insert("Deptor", ("deptor_id", DebtorId), ("name", "Иванов Иван Иванович"));
            PacketRequestFactory.CoreFactory.BuildUnionPacketRequestController(conn, bridge.Object)
                .CreateRegulationContact(new OrganizationInfo { Title = "ИФНС № 1" }, "fns");
        }

        Assert.Equal(managerId, manager.ManagerId);
        Assert.Equal("Петров Пётр Петрович", manager.FullNames.Nominative);
        Assert.Equal(("rpss-1", "token"), (manager.RpssApiId, manager.RpssApiToken));
    }

    internal static Mock<IPacketRequestBridge> Bridge(string templates)
    {
        var bridge = new Mock<IPacketRequestBridge>();
        bridge.SetupGet(b => b.DebtorId).Returns(DebtorId);
        bridge.Setup(b => b.GetHtmlTemplatesDefaultPath()).Returns(templates);
        return bridge;
    }

    /// <summary>An empty tree of the program's request templates (html/…/packetRequest/regulationOrg).</summary>
    internal static string Templates()
    {
        var root = Path.Combine(Path.GetTempPath(), "packetreq_" + Guid.NewGuid().ToString("N"));
        Directory.CreateDirectory(Path.Combine(root, "packetRequest", "regulationOrg", "child", "RI"));
        return root;
    }
}
