using System;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;
using OBVEVO.Common;
using OBVEVO.Data;
using OBVEVO.DataExchange.Procedures;
using Xunit;

/// <summary>
/// Registering a procedure from the EFRSB list (132 ProcedureSelectForm, «Загрузить с ЕФРСБ»): the form's loader asks the
/// registry for the manager's procedures at the BaseEfrsbUrl setting, here a listener on this machine answering as the
/// registry does (api/procedures-for-manager).
/// </summary>
public class EfrsbProcedureLoadTests
{
    [Fact]
    public void The_registrys_procedures_of_the_manager_come_with_their_debtor_case_and_type()
    {
        var probe = new TcpListener(IPAddress.Loopback, 0);
        probe.Start();
        var url = "http://127.0.0.1:" + ((IPEndPoint)probe.LocalEndpoint).Port + "/";
        probe.Stop();
        var registry = new HttpListener();
        registry.Prefixes.Add(url);
        registry.Start();
        string asked = null;
        new Thread(() =>
        {
            var context = registry.GetContext();
            asked = context.Request.Url.PathAndQuery;
            var body = Encoding.UTF8.GetBytes("[{\"Должник\":{\"Наименование\":\"Иванов Иван Иванович\",\"ИНН\":\"500100732259\",\"ОГРН\":null,\"СНИЛС\":\"11223344595\",\"Адрес\":\"г Москва\"}," +
                "\"Номера_судебных_дел\":[\"А40-1/2024\"],\"Сообщения_на_ефрсб\":{\"Первое\":\"\\/Date(1704844800000)\\/\",\"Последнее\":null},\"Тип_процедуры\":\"РИ\"}]");
            context.Response.ContentType = "application/json; charset=utf-8";
            context.Response.OutputStream.Write(body, 0, body.Length);
            context.Response.Close();
        }) { IsBackground = true }.Start();
        var appData = Environment.GetEnvironmentVariable("APPDATA");
        var folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"), "EvvoTo", "AMA"));
        File.WriteAllText(Path.Combine(folder.FullName, "settings.config"), "<settings><BaseEfrsbUrl>" + url + "efrsb</BaseEfrsbUrl></settings>");
        Environment.SetEnvironmentVariable("APPDATA", folder.Parent.Parent.FullName);
        Settings.Instance.Reload();
        try
        {
            var manager = new ManagerDS().Manager.NewManagerRow();
            manager.inn = "770000000001";
            manager.lastname = "Петров";
            manager.firstname = "Пётр";
            manager.middlename = "Петрович";

            var procedure = Assert.Single(new ElrolorProcedureLoader("licence-id").GetProcedures(manager));

            Assert.StartsWith("/efrsb/ama-api.php/procedures-for-manager?inn=770000000001&", asked);
            Assert.Equal("Иванов Иван Иванович", procedure.DebtorName);
            Assert.Equal("500100732259", procedure.Inn);
            Assert.Equal("А40-1/2024", procedure.CaseNumber);
            Assert.Equal(DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization), procedure.ProcedureTypeId);
            Assert.Equal(new DateTime(2024, 1, 10), procedure.RegistrationDate);
        }
        finally
        {
            Environment.SetEnvironmentVariable("APPDATA", appData);
            Settings.Instance.Reload();
            registry.Close();
        }
    }
}
