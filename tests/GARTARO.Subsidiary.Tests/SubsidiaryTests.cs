using System;
using System.Collections.Generic;
using System.Linq;
using GARTARO.Subsidiary.Data;
using GARTARO.Subsidiary.Data.BO;
using OBVEVO.Domain.Procedures;
using Xunit;

public class SubsidiaryTests : IClassFixture<SchemaDatabase>
{
    readonly SchemaDatabase _db;

    public SubsidiaryTests(SchemaDatabase db) { _db = db; }

    static ControlPerson Person(string last, string first, string middle, string inn) => new ControlPerson
    {
        ControlType = "Руководитель должника",
        StartControlDate = new DateTime(2020, 2, 1),
        Contact = new ContactInfo
        {
            Lastname = last, Firstname = first, Middlename = middle, Inn = inn, IsPhysical = true,
            PassportSeries = "4500", PassportNumber = "123456", PassportGiven = "ОВД Тверского района",
            PassportGivenDate = new DateTime(2003, 2, 1), Snils = "112-233-445 95",
            HeadLastname = null,
            AddressFact = new ContactAddress { PostIndex = "101000", City = "Москва", AAddress = "ул. Мясницкая, 1", RegionId = 77 },
        },
    };

    static ControlPerson Add(System.Data.IDbConnection conn, Guid manproc, ControlPerson person)
    {
        var bo = new ControlPersonBO(conn, manproc);
        person.Contact.ContactId = bo.AddContact(person.Contact);
        bo.AddControlPerson(person);
        return bo.GetControlPersonByContactId(person.Contact.ContactId.Value);
    }

    [Fact]
    public void A_control_person_is_kept_with_its_contact_and_listed_by_name()
    {
        var manproc = Guid.NewGuid();
        using (var conn = _db.Open())
        {
            var bo = new ControlPersonBO(conn, manproc);
            var saved = Add(conn, manproc, Person("Иванов", "Пётр", "Сергеевич", "770100000001"));

            // The issue date rides in passport_given and comes back split off the text.
            Assert.Equal("ОВД Тверского района", saved.Contact.PassportGiven);
            Assert.Equal(new DateTime(2003, 2, 1), saved.Contact.PassportGivenDate);
            Assert.Equal("112-233-445 95", saved.Contact.Snils);
            Assert.Equal(77, saved.Contact.AddressFact.RegionId);
            Assert.Equal("101000, Москва, ул. Мясницкая, 1", saved.Contact.AddressFact.FullAddress);
            Assert.Equal("", saved.Contact.AddressPostal.FullAddress);
            Assert.Null(saved.FinishControlDate);

            var org = Person("ООО «Ромашка»", "", "", "7701000002");
            org.Contact.IsPhysical = false;
            org.Contact.HeadLastname = "Петров"; org.Contact.HeadFirstname = "Иван"; org.Contact.HeadMiddlename = "Ильич";
            var savedOrg = Add(conn, manproc, org);
            Assert.Equal("Иван", savedOrg.Contact.HeadFirstname);

            var names = bo.GetAllNamesByManprocId();
            Assert.Equal("Иванов П.С.", names[saved.ControlPersonId]);
            Assert.Equal("ООО «Ромашка»", names[savedOrg.ControlPersonId]);
            Assert.Equal(2, bo.GetControlPersonCount());
            Assert.Single(bo.GetControlPersonsByInn("770100000001"));
            Assert.Single(bo.FindPhysicalContactsByName("иванов пётр"));
            Assert.Single(bo.FindOrganizationByName("Ромашка"));
            Assert.True(bo.IsNamesSame(savedOrg, new ControlPerson { Contact = new ContactInfo { Lastname = "ООО \"Ромашка\"" } }));

            // An edit keeps the id and does not add the issue date a second time.
            saved.FinishControlDate = new DateTime(2021, 3, 4);
            saved.Contact.PassportGiven = saved.Contact.PassportGiven + " 01.02.2003";
            bo.UpdateContact(saved.Contact);
            bo.UpdateControlPerson(saved);
            var edited = bo.GetControlPersonById(saved.ControlPersonId);
            Assert.Equal(new DateTime(2021, 3, 4), edited.FinishControlDate);
            Assert.Equal("ОВД Тверского района", edited.Contact.PassportGiven);
            Assert.Equal(2, bo.GetAll().Count);

            bo.DeleteControlPerson(saved.ControlPersonId);
            Assert.Equal(new[] { savedOrg.ControlPersonId }, bo.GetAll().Select(p => p.ControlPersonId));
            Assert.NotNull(bo.GetContactById(saved.Contact.ContactId.Value));
        }
    }

    [Fact]
    public void A_prosecution_joins_its_persons_and_violations_and_sums_each_once()
    {
        var manproc = Guid.NewGuid();
        using (var conn = _db.Open())
        {
            var a = Add(conn, manproc, Person("Иванов", "Пётр", "Сергеевич", "770100000011"));
            var b = Add(conn, manproc, Person("Сидоров", "Олег", "Львович", "770100000012"));
            var violations = new ViolationBO(conn, manproc);
            Assert.Equal("1", violations.GetViolationTypeById(1).Number);
            foreach (var sum in new[] { 100m, 250m })
                violations.AddViolation(new Violation { TypeId = 2, DamageSum = sum, Description = "Вывод имущества", NumberLine = violations.GetLastNumberByTypeId(2) + 1 });
            var listed = violations.GetAllViolations();
            Assert.Equal(new[] { 1, 2 }, listed.Select(v => v.NumberLine));
            Assert.Equal(350m, violations.GetViolationTotals().Sum);

            var prosecutions = new ProsecutionBO(conn, manproc);
            prosecutions.AddProsecution(new Prosecution
            {
                ClaimSum = 1000m, SendDate = new DateTime(2022, 5, 6), ProsecutionResult = "Подано",
                ControlPersonIds = { a.ControlPersonId, b.ControlPersonId }, ViolationIds = { listed[0].Id },
            });
            var full = prosecutions.GetAllProsecutionsFull().Single();
            Assert.Equal(new[] { "Иванов Пётр Сергеевич", "Сидоров Олег Львович" }, full.GetControlPersonNames().OrderBy(n => n));
            Assert.Equal(new[] { listed[0].Id }, full.Violations.Select(v => v.Id));
            var totals = prosecutions.GetProsecutionTotals();
            Assert.Equal(2, totals.Count);
            Assert.Equal(1000m, totals.Sum);

            // The same set of persons may not be prosecuted twice.
            Assert.False(prosecutions.IsUniqueProsecutionControlPersons(new Prosecution { ProsecutionId = -1, ControlPersonIds = { b.ControlPersonId, a.ControlPersonId } }));
            Assert.True(prosecutions.IsUniqueProsecutionControlPersons(new Prosecution { ProsecutionId = -1, ControlPersonIds = { a.ControlPersonId } }));

            // Editing swaps the violation and drops a person.
            full.ViolationIds = new List<int> { listed[1].Id };
            full.ControlPersonIds = new List<int> { a.ControlPersonId };
            full.ProsecutionResult = "Удовлетворено";
            prosecutions.UpdateProsecution(full);
            var edited = prosecutions.GetFullById(full.ProsecutionId);
            Assert.Equal("Удовлетворено", edited.ProsecutionResult);
            Assert.Equal(new[] { listed[1].Id }, edited.ViolationIds);
            Assert.Equal(new[] { a.ControlPersonId }, edited.ControlPersonIds);

            // A deleted prosecution takes its links with it.
            prosecutions.DeleteProsecution(full.ProsecutionId);
            Assert.Empty(prosecutions.GetAllProsecutions());
            Assert.True(prosecutions.IsUniqueProsecutionControlPersons(new Prosecution { ProsecutionId = -1, ControlPersonIds = { a.ControlPersonId } }));
            Assert.Equal(2, new ControlPersonBO(conn, manproc).GetWithoutProsecution().Count);

            // The older list of prosecutions kept as JSON on the procedure.
            _db.Insert("ManagerProcedure", ("manproc_id", manproc));
            prosecutions.UpdateOldProsecutions(new[] { new SubsidiaryInfo { Номер = 1, ПривлечённыеЛица = "Иванов", СуммаТребований = 40m }, new SubsidiaryInfo { Номер = 2 } });
            var old = prosecutions.GetOldProsecutionTotals();
            Assert.Equal(2, old.Count);
            Assert.Equal(40m, old.Sum);
        }
    }

    [Fact]
    public void Copying_to_a_new_procedure_relinks_the_copies_and_numbering_goes_on()
    {
        Guid oldProc = Guid.NewGuid(), newProc = Guid.NewGuid();
        using (var conn = _db.Open())
        {
            var a = Add(conn, oldProc, Person("Иванов", "Пётр", "Сергеевич", "770100000021"));
            var violations = new ViolationBO(conn, oldProc);
            violations.AddViolation(new Violation { TypeId = 1, NumberLine = 1, DamageSum = 10m, StartDate = new DateTime(2019, 1, 1) });
            var v = violations.GetAllViolations().Single();
            var prosecutions = new ProsecutionBO(conn, oldProc);
            prosecutions.AddProsecution(new Prosecution { ClaimSum = 500m, ControlPersonIds = { a.ControlPersonId }, ViolationIds = { v.Id } });

            using (var tr = conn.BeginTransaction())
            {
                prosecutions.CopyToNewProcedure(newProc, tr);
                tr.Commit();
            }

            var copy = new ProsecutionBO(conn, newProc).GetAllProsecutionsFull().Single();
            Assert.NotEqual(prosecutions.GetAllProsecutions().Single().ProsecutionId, copy.ProsecutionId);
            Assert.Equal("Иванов Пётр Сергеевич", copy.ControlPersons.Single().Contact.FullName);
            Assert.NotEqual(a.ControlPersonId, copy.ControlPersons.Single().ControlPersonId);
            Assert.Equal(new DateTime(2019, 1, 1), copy.Violations.Single().StartDate);
            Assert.Single(new ProsecutionBO(conn, oldProc).GetAllProsecutionsFull());

            // New rows after the copy get numbers past the copied ones.
            var b = Add(conn, newProc, Person("Сидоров", "Олег", "Львович", "770100000022"));
            new ViolationBO(conn, newProc).AddViolation(new Violation { TypeId = 2, NumberLine = 1 });
            Assert.Equal(2, new ControlPersonBO(conn, newProc).GetAll().Count);
            Assert.Equal(2, new ViolationBO(conn, newProc).GetAllViolations().Count);
        }
    }

    [Fact]
    public void A_collected_task_is_remembered_until_the_debtors_numbers_change()
    {
        var manproc = Guid.NewGuid();
        using (var conn = _db.Open())
        {
            var bo = new MimelioControlPersonBO(conn);
            Assert.Null(bo.GetMimelioControlPersonSavedTaskData(manproc));

            bo.SaveMimelioControlPersonSavedTaskData(manproc, 42u, "7701000002", "1027700000001", new DateTime(2024, 1, 2, 3, 4, 5));
            var saved = bo.GetMimelioControlPersonSavedTaskData(manproc);
            Assert.Equal(42u, saved.TaskId);
            Assert.Equal(new DateTime(2024, 1, 2, 3, 4, 5), saved.LoadDate);
            Assert.True(bo.IsCurrentDebtorDataActual(saved.InnOgrnHash, "7701000002", "1027700000001"));
            Assert.False(bo.IsCurrentDebtorDataActual(saved.InnOgrnHash, "7701000003", "1027700000001"));

            bo.DeleteMimelioSavedTaskData(manproc);
            Assert.Null(bo.GetMimelioControlPersonSavedTaskData(manproc));
        }
    }

    [Fact]
    public void The_control_log_lists_closed_periods_first_and_skips_other_lines()
    {
        var log = "С 01.03.2019 г. по настоящее время Участник\nпросто текст\nС 01.02.2015 г. по 31.12.2018 г. Руководитель\nС 01.01.2016 г. по 31.01.2016 г. Главный бухгалтер";
        // The program runs under the Russian culture (its Sub Main sets it); the dates are read in it.
        System.Threading.Thread.CurrentThread.CurrentCulture = new System.Globalization.CultureInfo("ru-RU");
        var items = new ControlPersonBO(null, Guid.Empty).GetControlPersonControlsInfo(log);
        Assert.Equal(new[] { "Руководитель", "Главный бухгалтер", "Участник" }, items.Select(i => i.ControlTypeName));
        Assert.Equal(new DateTime(2018, 12, 31), items[0].FinishControlDate);
        Assert.Null(items[2].FinishControlDate);
        Assert.False(string.IsNullOrEmpty(items[0].ControlTypeNameTP));
    }
}
