using System;
using System.Linq;
using GARTARO.Domain;
using OBVEVO.Data;
using OBVEVO.DataExchange;
using OBVEVO.DataExchange.CourtMessages;
using Xunit;

/// <summary>
/// The hearings of the case book put into the procedure's calendar (026 CalendarWorker, which the transfer runs
/// after downloading the case's documents): a document with a hearing becomes an open court task at the court's
/// address, once per procedure and hearing time.
/// </summary>
public class CalendarTests : IDisposable
{
    readonly SchemaDatabase _db = new SchemaDatabase();
    readonly Guid _manProcId = Guid.NewGuid();
    readonly Guid _debtorId = Guid.NewGuid();
    readonly Guid _documentId = Guid.NewGuid();

    public CalendarTests()
    {
        _db.Insert("Deptor", ("deptor_id", _debtorId), ("fullname", "ООО \"Должник\""), ("inn", "7701000001"));
        _db.Insert("ManagerProcedure", ("manproc_id", _manProcId), ("deptor_id", _debtorId),
            ("procedure_id", new Guid("00000002-0000-0000-0000-000000000000")));
        _db.Insert("Contact", ("contact_id", Guid.NewGuid()), ("type_id", DBCommon.GetGuid(DBCommon.ContactType.Court)),
            ("lastname", "Арбитражный суд города Москвы"), ("post_index", "115225"), ("region1", "Москва"), ("city", "Москва"),
            ("a_address", "ул. Большая Тульская, д. 17"));
        DB.g_Connection = _db.Open();
    }

    [Fact]
    public void HearingOfTheCaseBookBecomesOneOpenCourtTask()
    {
        var hearing = new DateTime(2024, 5, 20, 10, 30, 0);
        var documents = new[]
        {
            new CaseBookInfo { Id = _documentId, Date = new DateTime(2024, 5, 1), HearingDate = hearing, HearingPlace = "12",
                Court = "Арбитражный суд города Москвы", FilePath = "A40-1-2024.pdf" },
            new CaseBookInfo { Id = Guid.NewGuid(), Date = new DateTime(2024, 5, 2), Court = "Арбитражный суд города Москвы" }
        };
        var info = new DataTransferProcedureInfo { ManProcID = _manProcId, CaseBookProcedureId = Guid.NewGuid() };
        info.DebtorInfo.ID = _debtorId;
        var user = new User { Id = Guid.NewGuid(), Login = "manager", FullName = "Петров П. П." };
        var worker = new CalendarWorker();

        var messages = worker.GetCourtMessageInfos(documents).ToList();
        var task = Assert.Single(worker.GetAvailableAppointments(messages, new Appointment[0], info, user));

        Assert.Equal(hearing, task.AppointmentDate);
        Assert.Equal((int)AppointmentType.CalendarHearing, task.Type);
        Assert.Equal(_documentId, task.RefID);
        Assert.Equal((int)DBCommon.AppointmentTaskStatusEnum.Open, task.TaskStatus);
        Assert.Equal("12 кабинет", task.HearingPlace);
        Assert.Contains("Большая Тульская", task.Address);
        Assert.Contains(info.CaseBookProcedureId + "/" + _documentId + "/A40-1-2024.pdf", task.Url);
        Assert.Contains("Петров П. П.", task.Histories);

        var saved = worker.SaveAppointmentsToDB(new[] { task }).Single();
        Assert.NotEqual(Guid.Empty, saved.ID);
        // The hearing already in the calendar is not put there again.
        Assert.Empty(worker.GetAvailableAppointments(messages, new[] { saved }, info, user));
    }

    public void Dispose()
    {
        DB.g_Connection?.Dispose();
        DB.g_Connection = null;
        _db.Dispose();
    }
}
