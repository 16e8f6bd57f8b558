using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using GARTARO.Subsidiary.Data;
using GARTARO.Subsidiary.Forms;
using GARTARO.Subsidiary.Forms.Models;
using Interop.Datamart;
using Newtonsoft.Json;
using OBVEVO.Domain.Procedures;
using Xunit;

public class SubsidiaryFormTests : IClassFixture<SchemaDatabase>
{
    readonly SchemaDatabase _db;

    public SubsidiaryFormTests(SchemaDatabase db) { _db = db; }

    /// <summary>The program's side of the form (the VB SubsidiaryBridge): here it does nothing the test needs.</summary>
    class Bridge : ISubsidiaryBridge
    {
        public void SendDatamartStatistic(DMStatisticSections section) { }
        public void OpenDocumentForm(Guid manProcId, Form owner) { }
        public SubsidiaryInfo OpenOldSubsidiaryForm(Guid manprocId, SubsidiaryInfo subsidiaryInfo, Form owner) => null;
        public string GetLicenseToken() => "";
        public bool GetSupportIsActive() => true;
        public void ShowActivateSupportForm() { }
        public bool GetIsTrial() => false;
        public void OpenPacketRequest(Guid manProcID, Form owner) { }
        public void SetProcedureDeclarationDateByDialog(Guid manProcId, Form owner) { }
        public bool HasMimelioSubscription() => false;
        public void StartLoadControlPersons(Guid manprocId, IWin32Window parentDialog) { }
        public Dictionary<string, string> GetRegions() => new Dictionary<string, string>();
        public string GetFSManProcDir(Guid manProcId) => "";
        public void GenerateSubsidiaryLiabilityStatement(Guid manprocId, ProsecutionFull prosecution, bool isSaveFM, IWin32Window formOwner) { }
        public void OpenSubsidiaryLiabilityStatementByFormActionProps(Guid manProcId, Form owner) { }
    }

    [Fact]
    public void Persons_entered_on_the_page_become_one_prosecution_each_when_moved()
    {
        Guid manproc = Guid.NewGuid(), debtor = Guid.NewGuid();
        _db.Insert("Deptor", ("deptor_id", debtor), ("inn", "7701000099"));
        _db.Insert("ManagerProcedure", ("manproc_id", manproc), ("deptor_id", debtor));
        var bridge = new Bridge();
        using (var conn = _db.Open())
        using (var form = new FormSubsidiaryMain(conn, manproc, bridge))
        {
            // The calls and JSON as the form's page (html/Forms/subsidiaryMain.index.html) makes them.
            foreach (var (last, inn) in new[] { ("Иванов", "770100000031"), ("Петров", "770100000032") })
            {
                Assert.True(form.CanAddControlPersonByInn(inn));
                var contact = $"{{\"Lastname\":\"{last}\",\"Firstname\":\"Иван\",\"Middlename\":\"Ильич\",\"Inn\":\"{inn}\",\"IsContactPhysical\":true";
                var contactId = JsonConvert.DeserializeObject<Guid>(form.AddContact(contact + "}"));
                form.AddControlPerson($"{{\"Contact\":{contact},\"ContactId\":\"{contactId}\"}},\"ControlType\":\"Участник\",\"StartControlDate\":\"2020-01-01\",\"FinishControlDate\":null}}");
                Assert.False(form.CanAddControlPersonByInn(inn));
            }
            // A person already in a prosecution is not moved again.
            var first = new GARTARO.Subsidiary.Data.BO.ControlPersonBO(conn, manproc).GetAll().Single(p => p.Contact.Lastname == "Иванов").ControlPersonId;
            form.AddProsecution($"{{\"ProsecutionId\":0,\"ControlPersonIds\":[{first}],\"ViolationIds\":[],\"SendDate\":null,\"ClaimSum\":5,\"ProsecutionResult\":\"\"}}");

            form.MoveControlPersonsToProsecutions();

            Assert.Equal("[]", form.GetControlPersonsWithoutProsecutions());
            var prosecutions = new GARTARO.Subsidiary.Data.BO.ProsecutionBO(conn, manproc).GetAllProsecutions();
            Assert.Equal(2, prosecutions.Count);
            Assert.All(prosecutions, p => Assert.Single(p.ControlPersonIds));
            // The persons are the debtor's contacts now.
            Assert.Equal(2L, Count(conn, "SELECT COUNT(*) FROM DeptorContacts WHERE deptor_id = @id", debtor));
        }
    }

    static long Count(Npgsql.NpgsqlConnection conn, string sql, Guid id)
    {
        using (var cmd = new Npgsql.NpgsqlCommand(sql, conn))
        {
            cmd.Parameters.AddWithValue("id", id);
            return (long)cmd.ExecuteScalar();
        }
    }
}
