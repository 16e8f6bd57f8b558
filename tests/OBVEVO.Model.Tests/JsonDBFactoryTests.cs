using System;
using System.Globalization;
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
    }
}
