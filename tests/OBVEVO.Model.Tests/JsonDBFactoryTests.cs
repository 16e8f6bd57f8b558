using System;
using System.Globalization;
using System.Linq;
using System.Threading;
using Newtonsoft.Json;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using OBVEVO.Domain.CreditorMeetings;
using OBVEVO.Model.Assembly;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace OBVEVO.Model.Tests
{
    public class JsonDBFactoryTests : IDisposable
    {
        private readonly SchemaDatabase _db = new SchemaDatabase();
        private readonly CultureInfo _culture = Thread.CurrentThread.CurrentCulture;

        public JsonDBFactoryTests()
        {
            DB.g_Connection = _db.Connection;
        }

        public void Dispose()
        {
            Thread.CurrentThread.CurrentCulture = _culture;
            DB.CloseDatabaseConnection();
            _db.Dispose();
        }

        [Fact]
        public void MorningReceptionTimesReadInARussianCultureAreSavedBackAsTheyWere()
        {
            var managerId = Guid.NewGuid();
            _db.Execute("INSERT INTO Manager (manager_id, reception_time_begin, reception_time_end) VALUES (@p0, @p1, @p2)",
                managerId, new DateTime(2024, 1, 1, 9, 30, 0), new DateTime(2024, 1, 1, 17, 0, 0));
            Thread.CurrentThread.CurrentCulture = new CultureInfo("ru-RU");

            var times = JsonConvert.DeserializeObject<IntervalTime>(JsonDBFactory.GetDefaultReceptionTimeJson(managerId));
            JsonDBFactory.SetDefaultReceptionTime(managerId, times.Begin, times.End);

            var manager = ManagerBO.GetById(managerId).Manager[0];
            Assert.Equal(new TimeSpan(9, 30, 0), manager.reception_time_begin.TimeOfDay);
            Assert.Equal(new TimeSpan(17, 0, 0), manager.reception_time_end.TimeOfDay);
        }

        [Fact]
        public void EditingAMeetingPrefillsTheAddressOfTheLatestEarlierMeeting()
        {
            var manproc = Guid.NewGuid();
            foreach (var (day, street) in new[] { (1, "Первая"), (10, "Вторая"), (20, "Текущая") })
                _db.Insert("Assembly", ("assembly_id", Guid.NewGuid()), ("manproc_id", manproc), ("type", (int)AssemblyType.Creditors),
                    ("assembly_date", new DateTime(2024, 5, day)), ("json", "{\"адресСобрания\":{\"полныйАдрес\":\"" + street + "\"}}"));

            var address = JsonDBFactory.LastMeetingAddress(manproc, AssemblyType.Creditors, "2024-05-20", true);

            Assert.Equal("Вторая", address.AddressString);
        }

        private Guid Participant(Guid manproc, string name, decimal buildingSum)
        {
            Guid contact = Guid.NewGuid(), registry = Guid.NewGuid(), claim = Guid.NewGuid();
            _db.Insert("Contact", ("contact_id", contact), ("lastname", name), ("firstname", ""), ("middlename", ""), ("inn", "500100732259"),
                ("post_index", ""), ("region1", ""), ("city", ""), ("a_address", ""));
            _db.Insert("CreditorRegistry", ("registry_id", registry), ("contact_id", contact), ("manproc_id", manproc), ("queue", (short)100), ("part", (short)1));
            _db.Insert("CreditorClaim", ("claim_id", claim), ("root_id", claim), ("registry_id", registry), ("date_in", new DateTime(2024, 4, 1)),
                ("include", true), ("is_archive", false), ("building_sum", buildingSum));
            return contact;
        }

        [Fact]
        public void EachParticipantOfConstructionGetsTheSumOfItsOwnClaims()
        {
            var manproc = _db.Procedure(Guid.NewGuid(), "ООО Застройщик", 2);
            var first = Participant(manproc, "Иванов", 100m);
            var second = Participant(manproc, "Петров", 250m);

            var members = JsonDBFactory.GetCreditorsBuildersForMembers(manproc, new DateTime(2024, 6, 1));

            Assert.Equal(100m, members.Single(m => m.Id == first).ClaimSum.NotDeposit);
            Assert.Equal(250m, members.Single(m => m.Id == second).ClaimSum.NotDeposit);
        }
    }
}
