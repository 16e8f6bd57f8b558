using System;
using System.Linq;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using OBVEVO.Domain.CreditorMeetings;
using OBVEVO.Domain.CreditorMeetings.Agenda;
using OBVEVO.Model.Assembly;
using Xunit;

namespace OBVEVO.Model.Tests
{
    /// <summary>
    /// A creditors' meeting of a procedure in a database made from the schema, one per test.
    /// </summary>
    public class MeetingAgendaTests : IDisposable
    {
        private readonly SchemaDatabase _db = new SchemaDatabase();
        private readonly Guid _manProcId = Guid.NewGuid();
        private readonly Guid _managerId = Guid.NewGuid();
        private readonly Guid _deptorId = Guid.NewGuid();

        public MeetingAgendaTests()
        {
            DB.g_Connection = _db.Connection;
            _db.Execute("INSERT INTO Deptor (deptor_id, name) VALUES (@p0, @p1)", _deptorId, "ООО \"Ромашка\"");
            _db.Execute("INSERT INTO ManagerProcedure (manproc_id, manager_id, procedure_id, deptor_id, closed) VALUES (@p0, @p1, @p2, @p3, false)",
                _manProcId, _managerId, DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedingsNew), _deptorId);
        }

        public void Dispose()
        {
            DB.CloseDatabaseConnection();
            _db.Dispose();
        }

        [Fact]
        public void AMeetingsAgendaGoesFromItsStoredJsonToTheDocumentsAndTheAgendaOfTheProcedures()
        {
            var meeting = new Meeting
            {
                Id = Guid.NewGuid(),
                MeetingDate = new DateTime(2024, 3, 1, 10, 0, 0),
                Status = new MeetingStatus { IsScheduled = true },
                Questions = new SortedQuestions
                {
                    MainQuestions = new[] { new Question { Title = "Отчет конкурсного управляющего" }, new Question { Title = "Выбор реестродержателя" } },
                    AdditionalQuestions = new Question[0],
                    Suggestions = new Question[0]
                }
            };
            var adapter = new AssemblyAdapter { ManProcId = _manProcId, Type = AssemblyType.Creditors };
            adapter.Json = JsonConvert.SerializeObject(meeting, JsonDBFactory.JsonDateSettings);
            Assert.Equal(meeting.Id, adapter.CreateToDB().assembly_id);

            var agenda = new AssemblyDocService().GetAgendaArray(meeting.Id);
            Assert.Equal(new[] { "Отчет конкурсного управляющего", "Выбор реестродержателя" }, agenda.Select(a => a.Title));
            Assert.Equal(new[] { "1", "2" }, agenda.Select(a => a.Number));

            var procedures = JObject.Parse(JsonDBFactory.GetProceduresAgenda(_managerId, AssemblyType.Creditors, _manProcId));
            Assert.Contains("Выбор реестродержателя", procedures.ToString());
            Assert.True((bool)procedures[_manProcId.ToString()]["текущая"]);

            _db.Execute("UPDATE Assembly SET post_index = '101000' WHERE assembly_id = @p0", meeting.Id);
            _db.Execute("INSERT INTO Manager (manager_id, lastname, firstname, middlename, a_city) VALUES (@p0, 'Иванов', 'Иван', 'Иванович', 'Тверь')", _managerId);
            _db.Execute("UPDATE Deptor SET city = 'Москва', a_address = 'ул. Ленина, д. 1' WHERE deptor_id = @p0", _deptorId);
            var meetings = JObject.Parse(JsonDBFactory.GetProcedureAgendaFull(_manProcId));
            Assert.Equal("Тверь Иванов И.И.", (string)meetings[meeting.Id.ToString()]["управляющий"]);
            Assert.Equal("Москва", (string)meetings[meeting.Id.ToString()]["город"]);
            Assert.Equal("ул. Ленина, д. 1", (string)meetings[meeting.Id.ToString()]["адресПроведения"]);
            Assert.Equal(new DateTime(2024, 3, 1, 10, 0, 0), (DateTime)meetings[meeting.Id.ToString()]["дата"]);
            Assert.Equal("-", (string)meetings[meeting.Id.ToString()]["основание"]);
            Assert.Equal("101000", (string)meetings[meeting.Id.ToString()]["индекс"]);
        }

        [Fact]
        public void ABuildersNoticeListHoldsItsHousingCreditors()
        {
            _db.Execute("UPDATE Deptor SET category = @p0 WHERE deptor_id = @p1", DeptorBO.BuilderCategory, _deptorId);
            var contactId = Guid.NewGuid();
            var registryId = Guid.NewGuid();
            // As the contact form saves a person: the postal address left empty.
            _db.Execute("INSERT INTO Contact (contact_id, type_id, lastname, firstname, middlename, region1, post_index, city, a_address, region2, post_index2, city2, a_address2) " +
                "VALUES (@p0, @p1, 'Петров', 'Пётр', 'Петрович', 'Москва', '101000', 'Москва', 'ул. Ленина, д. 1', '', '', '', '')", contactId, DBCommon.GetGuid(DBCommon.ContactType.Person));
            _db.Execute("INSERT INTO CreditorRegistry (registry_id, root_id, manproc_id, contact_id, queue, part, date_in) VALUES (@p0, @p0, @p1, @p2, 100, 1, @p3)",
                registryId, _manProcId, contactId, new DateTime(2024, 1, 10));
            _db.Execute("INSERT INTO CreditorClaim (claim_id, registry_id, manproc_id, root_id, claim, building_sum, date_in, include, status, is_archive) VALUES (@p0, @p1, @p2, @p0, 'Квартира № 5', 2500000, @p3, true, 0, false)",
                Guid.NewGuid(), registryId, _manProcId, new DateTime(2024, 1, 10));

            var members = JArray.Parse(JsonDBFactory.GetCreditorsBuildersForNotification(_manProcId, new DateTime(2024, 3, 1)));
            var member = Assert.Single(members);
            Assert.Equal(contactId, (Guid)member["id"]);
            Assert.Equal("Петров Пётр Петрович", (string)member["наименованиеУчастника"]);
        }
    }
}
