using System;
using System.Linq;
using OBVEVO.DBUpdate.AppointmentUpdate;
using OBVEVO.DBUpdate.ContactUpdate;
using OBVEVO.DBUpdate.CourtDocumentsUpdate;
using OBVEVO.DBUpdate.DebtorDebt;
using OBVEVO.DBUpdate.DebtorDebtUpdate;
using OBVEVO.DBUpdate.ItemList;
using OBVEVO.DBUpdate.ManagerProcedureUpdate;
using OBVEVO.DBUpdate.UserDataExchangeOptionsUpdate;
using OBVEVO.Model.DataExchange;
using Xunit;

/// <summary>The steps that fill new columns of existing rows, each on the tables it reads.</summary>
public class RowStepTests
{
    const string Procedures =
        "CREATE TABLE Deptor (deptor_id uuid PRIMARY KEY, name text, id_region int, region1 text);" +
        "CREATE TABLE ProcedureList (procedure_id uuid PRIMARY KEY, shortname text);" +
        "CREATE TABLE ManagerProcedure (manproc_id uuid PRIMARY KEY, deptor_id uuid, procedure_id uuid, assigned_manager_date timestamp, open_proc_court_doc_id uuid);";

    static Guid AddProcedure(SchemaDatabase db, string debtor, int? regionId, string region)
    {
        Guid deptor = Guid.NewGuid(), procedure = Guid.NewGuid();
        db.Execute("INSERT INTO Deptor VALUES (@p0, @p1, @p2, @p3)", deptor, debtor, regionId, region);
        db.Execute("INSERT INTO ManagerProcedure (manproc_id, deptor_id, procedure_id) VALUES (@p0, @p1, '00000002-0000-0000-0000-000000000000')", procedure, deptor);
        return procedure;
    }

    [Fact]
    public void ItemsWithoutLocationTakeTheDebtorsRegionAndTheDebtorIsNamed()
    {
        using (var db = new SchemaDatabase(Procedures + "CREATE TABLE ItemList (item_id uuid PRIMARY KEY, manproc_id uuid, region_code smallint)"))
        {
            Guid coded = AddProcedure(db, "ООО Ромашка", 66, null), named = AddProcedure(db, "ООО Лютик", null, "Московская обл."),
                unknown = AddProcedure(db, "ООО Василёк", null, "Нигде");
            db.Execute("INSERT INTO ItemList VALUES (gen_random_uuid(), @p0, NULL), (gen_random_uuid(), @p1, NULL), (gen_random_uuid(), @p2, NULL), (gen_random_uuid(), @p1, 77)", coded, named, unknown);

            string debtors = new ItemListTo32300(db.Connection, null).Update();

            Assert.Equal("ООО Лютик, ООО Ромашка", debtors);
            Assert.Equal((short)66, db.Scalar("SELECT region_code FROM ItemList WHERE manproc_id = @p0", coded));
            Assert.Equal(1L, db.Scalar("SELECT count(*) FROM ItemList WHERE manproc_id = @p0 AND region_code = 50", named));
            Assert.Equal(1L, db.Scalar("SELECT count(*) FROM ItemList WHERE manproc_id = @p0 AND region_code = 77", named));
            Assert.Null(db.Scalar("SELECT region_code FROM ItemList WHERE manproc_id = @p0", unknown));
            Assert.Equal("", new ItemListTo32300(db.Connection, null).Update());
        }
    }

    [Fact]
    public void ReceivablesWithoutRegionTakeTheDebtorsRegion()
    {
        using (var db = new SchemaDatabase(Procedures + "CREATE TABLE DeptorsDebt (ID uuid PRIMARY KEY, manproc_id uuid, region_code smallint)"))
        {
            Guid procedure = AddProcedure(db, "ИП Петров", null, "Республика Татарстан");
            db.Execute("INSERT INTO DeptorsDebt VALUES (gen_random_uuid(), @p0, NULL)", procedure);

            new DeptorsDebtTo32300(db.Connection, null).Update();

            Assert.Equal((short)16, db.Scalar("SELECT region_code FROM DeptorsDebt"));
        }
    }

    [Fact]
    public void ContactRegionCodesComeFromTheirRegionNames()
    {
        using (var db = new SchemaDatabase("CREATE TABLE Contact (contact_id uuid PRIMARY KEY, region1 text, region2 text, id_region int, id_region_postal int)"))
        {
            Guid moscow = Guid.NewGuid(), kept = Guid.NewGuid();
            db.Execute("INSERT INTO Contact VALUES (@p0, 'г. Москва', 'Ханты-Мансийский автономный округ - Югра', NULL, NULL), (@p1, 'Тверская область', 'Марс', 5, NULL)", moscow, kept);

            new ContactRegionsUpdateTo32600().Update(db.Connection, null);

            Assert.Equal(77, db.Scalar("SELECT id_region FROM Contact WHERE contact_id = @p0", moscow));
            Assert.Equal(86, db.Scalar("SELECT id_region_postal FROM Contact WHERE contact_id = @p0", moscow));
            Assert.Equal(5, db.Scalar("SELECT id_region FROM Contact WHERE contact_id = @p0", kept));
            Assert.Null(db.Scalar("SELECT id_region_postal FROM Contact WHERE contact_id = @p0", kept));
        }
    }

    [Fact]
    public void ExactSumMovesToTheRecoveredSumAndConflictingSumsNameTheirProcedure()
    {
        using (var db = new SchemaDatabase(Procedures +
            "CREATE TABLE DeptorsDebt (ID uuid PRIMARY KEY, manproc_id uuid, ExactSumm numeric, sum_exacted numeric)"))
        {
            db.Execute("INSERT INTO ProcedureList VALUES ('00000002-0000-0000-0000-000000000000', 'КП')");
            Guid moved = AddProcedure(db, "ООО Ромашка", null, null), conflict = AddProcedure(db, "ООО Лютик", null, null);
            db.Execute("INSERT INTO DeptorsDebt VALUES (gen_random_uuid(), @p0, 1500, 0), (gen_random_uuid(), @p1, 700, 500), (gen_random_uuid(), @p1, 300, 300)", moved, conflict);

            new DebtorDebtTo3260().Update(db.Connection, null);
            var names = new DebtorsDebtExactWarningTo32601().GetWarningManagerProcedureNames(db.Connection, null).ToList();

            Assert.Equal(1500m, db.Scalar("SELECT sum_exacted FROM DeptorsDebt WHERE manproc_id = @p0", moved));
            Assert.Equal(new[] { "ООО Лютик (КП)" }, names);
        }
    }

    [Fact]
    public void ProcedureGetsTheCourtActOfTheManagersAssignmentDay()
    {
        using (var db = new SchemaDatabase(Procedures +
            "CREATE TABLE CourtDocuments (id uuid PRIMARY KEY, manproc_id uuid, publish_date timestamp, file_path text, in_file_storage boolean)"))
        {
            Guid procedure = AddProcedure(db, "ООО Ромашка", null, null), other = AddProcedure(db, "ООО Лютик", null, null);
            db.Execute("UPDATE ManagerProcedure SET assigned_manager_date = '2019-03-04 00:00'");
            Guid act = Guid.NewGuid();
            db.Execute("INSERT INTO CourtDocuments VALUES (gen_random_uuid(), @p0, '2019-02-01 10:00', 'Определения суда\\a.pdf', NULL), " +
                       "(@p1, @p0, '2019-03-04 15:30', '/home/user/b.pdf', NULL), (gen_random_uuid(), @p0, '2019-03-05 09:00', NULL, NULL)", procedure, act);

            new ManagerProcedureTo32900(db.Connection, null).Update();
            new CourtDocumentsUpdateTo32900().UpdateTo32900(db.Connection, null);

            Assert.Equal(act, db.Scalar("SELECT open_proc_court_doc_id FROM ManagerProcedure WHERE manproc_id = @p0", procedure));
            Assert.Null(db.Scalar("SELECT open_proc_court_doc_id FROM ManagerProcedure WHERE manproc_id = @p0", other));
            Assert.Equal("Определения суда\\a.pdf:True|/home/user/b.pdf:False|:False",
                string.Join("|", db.Scalar("SELECT string_agg(coalesce(file_path, '') || ':' || CASE WHEN in_file_storage THEN 'True' ELSE 'False' END, '|' ORDER BY publish_date) FROM CourtDocuments")));
        }
    }

    [Fact]
    public void NewFlagsAreSetForRowsEnteredBeforeThem()
    {
        using (var db = new SchemaDatabase(
            "CREATE TABLE DeptorsDebt (ID uuid PRIMARY KEY, in_report boolean);" +
            "CREATE TABLE ItemList (item_id uuid PRIMARY KEY, is_personal boolean, item_sold boolean, is_sale_paid boolean)"))
        {
            db.Execute("INSERT INTO DeptorsDebt VALUES (gen_random_uuid(), NULL), (gen_random_uuid(), FALSE)");
            db.Execute("INSERT INTO ItemList VALUES (gen_random_uuid(), TRUE, TRUE, NULL), (gen_random_uuid(), TRUE, FALSE, NULL), (gen_random_uuid(), FALSE, TRUE, NULL)");

            new DeptorsDebt3240To3250().Update(db.Connection, null);
            new PersonalPropertyUpdateSale2702To3280(db.Connection, null).Update();

            Assert.Equal(1L, db.Scalar("SELECT count(*) FROM DeptorsDebt WHERE in_report"));
            Assert.Equal(1L, db.Scalar("SELECT count(*) FROM DeptorsDebt WHERE NOT in_report"));
            Assert.Equal(1L, db.Scalar("SELECT count(*) FROM ItemList WHERE is_sale_paid"));
            Assert.Equal(1L, db.Scalar("SELECT count(*) FROM ItemList WHERE is_sale_paid AND is_personal AND item_sold"));
        }
    }

    [Fact]
    public void UsersExchangeFlagsBecomeTheirSettingsAndTheOldColumnsGo()
    {
        using (var db = new SchemaDatabase("CREATE TABLE UserList (user_id uuid PRIMARY KEY, data_exchange_settings text, download_efrsb_messages boolean, " +
            "send_court_dates_to_google_calendar boolean, should_save_claims boolean, skip_claims_without_contact_data boolean)"))
        {
            Guid user = Guid.NewGuid();
            db.Execute("INSERT INTO UserList VALUES (@p0, NULL, TRUE, FALSE, TRUE, FALSE)", user);

            new UserDataExchangeOptionsUpdate().Update(db.Connection, null);

            var settings = DataExchangeSettingsSerializer.DeserializeSettings((string)db.Scalar("SELECT data_exchange_settings FROM UserList"));
            Assert.True(settings.DownloadEfrsbMessage);
            Assert.False(settings.SendCourtDatesToGoogleCalendar);
            Assert.True(settings.ShouldSaveClaims);
            Assert.False(settings.SkipClaimsWithoutContactData);
            Assert.True(settings.GetCourtDates && settings.SaveCourtDocs);
            Assert.Equal(2L, db.Scalar("SELECT count(*) FROM information_schema.columns WHERE table_name = 'userlist'"));
        }
    }

    [Fact]
    public void TasksWithoutAnEndEndWhenTheyStart()
    {
        using (var db = new SchemaDatabase("CREATE TABLE Appointments (appointment_id uuid PRIMARY KEY, appointment_date timestamp, appointment_end_date timestamp)"))
        {
            db.Execute("INSERT INTO Appointments VALUES (gen_random_uuid(), '2020-05-01 10:00', NULL), (gen_random_uuid(), '2020-05-02 10:00', '2020-05-03 18:00')");

            new UpdateAppointments31303to3140().Update(db.Connection, null);

            Assert.Equal(0L, db.Scalar("SELECT count(*) FROM Appointments WHERE appointment_end_date IS NULL"));
            Assert.Equal(new DateTime(2020, 5, 3, 18, 0, 0), db.Scalar("SELECT appointment_end_date FROM Appointments WHERE appointment_date = '2020-05-02 10:00'"));
            Assert.Equal(new DateTime(2020, 5, 1, 10, 0, 0), db.Scalar("SELECT appointment_end_date FROM Appointments WHERE appointment_date = '2020-05-01 10:00'"));
        }
    }

    [Fact]
    public void SoldReceivablesTakeTheirPriceFromTheSaleJsonAndNullSumsBecomeZero()
    {
        using (var db = new SchemaDatabase())
        {
            Guid sold = Guid.NewGuid(), unsold = Guid.NewGuid();
            db.Execute("INSERT INTO DeptorsDebt (ID, debt_sale, analyse_revision) VALUES (@p0, '{\"isSold\":true,\"soldSum\":\"1500\"}', '3'), (@p1, '{\"isSold\":false,\"soldSum\":\"\"}', NULL)", sold, unsold);

            new DebtorDebtUpdateAnalyse3150to31501().Update(db.Connection, null);

            Assert.Equal(true, db.Scalar("SELECT item_sold FROM DeptorsDebt WHERE ID = @p0", sold));
            Assert.Equal(1500m, db.Scalar("SELECT price_sold FROM DeptorsDebt WHERE ID = @p0", sold));
            Assert.Equal(0m, db.Scalar("SELECT price_sold FROM DeptorsDebt WHERE ID = @p0", unsold));
            Assert.Equal(0m, db.Scalar("SELECT ExactSumm FROM DeptorsDebt WHERE ID = @p0", unsold));
        }
    }

    [Fact]
    public void AnalysisJsonMovesToItsColumnsAndWrittenOffReceivablesWithARequestGetTheirLetterAndDebitedSum()
    {
        using (var db = new SchemaDatabase())
        {
            Guid id = Guid.NewGuid(), noLink = Guid.NewGuid();
            db.Execute("INSERT INTO DeptorsDebt (ID, Summ, DebtStatus, has_request, analyse_data) VALUES (@p0, 700, 2, TRUE, " +
                       "'{\"краткоеОписание\":\"Долг\",\"ссылкаНаСправку\":\"http://a\",\"оценочнаяСтоимостьЗадолженности\":\"100\"}')", id);
            // The program writes an analysis without a link as null.
            db.Execute("INSERT INTO DeptorsDebt (ID, analyse_data) VALUES (@p0, " +
                       "'{\"краткоеОписание\":\"Заём\",\"ссылкаНаСправку\":null,\"оценочнаяСтоимостьЗадолженности\":\"50\"}')", noLink);

            new DebtorDebtUpdateAnalyse3140to3150().Update(db.Connection, null);

            Assert.Equal(700m, db.Scalar("SELECT sum_debited FROM DeptorsDebt WHERE ID = @p0", id));
            Assert.Contains("\"IsSend\":true", (string)db.Scalar("SELECT debt_pretenzion FROM DeptorsDebt WHERE ID = @p0", id));
            Assert.Equal("Долг|100|http://a", db.Scalar("SELECT analyse_data || '|' || analyse_price || '|' || analyse_url FROM DeptorsDebt WHERE ID = @p0", id));
            Assert.Equal("Заём|50|NULL", db.Scalar("SELECT analyse_data || '|' || analyse_price || '|' || coalesce(analyse_url, 'NULL') FROM DeptorsDebt WHERE ID = @p0", noLink));
        }
    }
}
