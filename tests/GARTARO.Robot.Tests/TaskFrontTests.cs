using System;
using System.Collections.Generic;
using System.Linq;
using GARTARO.Robot;
using GARTARO.Robot.mdb;
using GARTARO.Robot.task;
using Xunit;

/// <summary>
/// The manager's task front as the task panel builds it: the case repository over the database,
/// the task builder and the planner, at a fixed date.
/// </summary>
public class TaskFrontTests : IClassFixture<SchemaDatabase>
{
    readonly SchemaDatabase _db;

    public TaskFrontTests(SchemaDatabase db)
    {
        _db = db;
        _db.WriteSettings();
    }

    class Today : ITimeProvider
    {
        public DateTime Now => new DateTime(2024, 3, 4, 10, 0, 0);
    }

    [Fact]
    public void Observation_gets_its_EFRSB_introduction_and_request_letters_by_working_day_deadlines_until_resolved()
    {
        var manager = Guid.NewGuid();
        var observation = _db.Procedure(manager, "Сигма", 5, start: new DateTime(2024, 3, 1));
        _db.Procedure(manager, "Тау", 5, closed: true);
        _db.Procedure(manager, "Ипсилон", 5, start: new DateTime(2023, 9, 10));

        using (var conn = _db.Open())
        {
            var time = new Today();
            var cases = new Дело(new ActualGuidProvider(), conn, time);
            var scheduler = new Планировщик(new Постановщик(), cases, cases, time);

            var procedures = cases.ВсеПроцедуры();
            var procedure = Assert.Single(procedures);
            Assert.Equal("Наблюдение", procedure.тип.Полностью);

            var front = scheduler.Запланировать_фронт_задач(new List<IЗадача>(), procedures);
            Assert.All(front, t => Assert.Equal(observation.ToString(), t.ПроцедураID));
            // Resolution on Friday 1 March: three working days for the EFRSB notice, five for the letters.
            var notice = Assert.Single(front, t => t.Формулировка == "Опубликовать в ЕФРСБ сообщение о введении процедуры наблюдения");
            Assert.Equal(new DateTime(2024, 3, 6), notice.К_сроку);
            Assert.Equal("Опубликовать_на_ЕФРСБ_объявление", notice.Тип.Основной);
            Assert.Equal(new DateTime(2024, 3, 8), Assert.Single(front, t => t.Формулировка == "Отправить \"Запрос в ИФНС\"").К_сроку);
            Assert.Equal(15, front.Count(t => t.Формулировка.StartsWith("Отправить \"")));
            Assert.DoesNotContain(front, t => t.Тип.Второстепенный == "Сбой");

            // The notice marked done on 5 March leaves the front; entering its data is due the next working day.
            _db.Insert("Appointments", ("manproc_id", observation), ("type", (short)2), ("appointment_date", new DateTime(2024, 3, 5)),
                ("short_description", notice.Формулировка + " до " + notice.К_сроку.ToLongDateString()));
            front = scheduler.Запланировать_фронт_задач(new List<IЗадача>(), procedures);
            Assert.DoesNotContain(front, t => t.Формулировка == notice.Формулировка);
            Assert.Equal(new DateTime(2024, 3, 6), Assert.Single(front, t => t.Формулировка == "Внести данные о размещении сведений о введении процедуры в ЕФРСБ").К_сроку);
        }
    }

    [Fact]
    public void A_task_marked_done_is_registered_as_solved_on_its_date_and_leaves_the_front()
    {
        var manager = Guid.NewGuid();
        var user = Guid.NewGuid();
        var observation = _db.Procedure(manager, "Фи", 5, start: new DateTime(2024, 3, 1));
        using (var conn = _db.Open())
        {
            var time = new Today();
            var cases = new Дело(new ActualGuidProvider(), conn, time);
            var scheduler = new Планировщик(new Постановщик(), cases, cases, time);
            var procedures = cases.ВсеПроцедуры().Where(p => p.ID == observation.ToString()).ToList();
            var task = scheduler.Запланировать_фронт_задач(new List<IЗадача>(), procedures).First(t => t.Формулировка == "Отправить \"Запрос в ИФНС\"");

            // As the task panel's MarkTaskDone does it.
            task.Статус = Статус.Отмечена_выполненной;
            task.ПостановщикЗадачи = user;
            task.ОтветственныйЗаВыполнение = user;
            cases.Зарегистрировать_решение(task, "2");

            Assert.Equal(time.Now.Date, cases.Задача_решена(task).ДатаРешения);
            Assert.Equal(user, _db.Scalar("SELECT assignee_id FROM Appointments WHERE manproc_id = @p0", observation));
            Assert.DoesNotContain(scheduler.Запланировать_фронт_задач(new List<IЗадача>(), procedures), t => t.Формулировка == task.Формулировка);
        }
    }
}
