using System;
using System.Data;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using App.DataExchange;
using DataAccess;
using DebtorAccountsData;
using DocumentFormat.OpenXml;
using DocumentFormat.OpenXml.Packaging;
using DocumentFormat.OpenXml.Spreadsheet;
using GARTARO.Data.CS.BankruptcyEstate.SelectionCollateralProperty;
using GARTARO.Data.CS.Debtor.Model;
using GARTARO.Data.CS.ImportBankStatement.Model;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using Xunit;

/// <summary>
/// Plain records that the program meets every day (an account without a purpose, a debtor's last open procedure, a
/// new work group, a deposit sheet whose header is not on the first sheet, a claim's saved pledge links) are read and
/// saved through the program's own code without an error and without losing data.
/// </summary>
public class RecordsKeptOnPlainInputTests : IClassFixture<SchemaDatabase>
{
    readonly SchemaDatabase _db;

    public RecordsKeptOnPlainInputTests(SchemaDatabase db) { _db = db; }

    sealed class Bridge : IBankStatementBridge
    {
        public void OpenContactFormReadOnly(Guid contactId, Form owner = null) { }
        public Guid OpenContactForm() => Guid.Empty;
        public bool IsEnterprise() => false;
    }

    (Guid Procedure, Guid Debtor, Guid Bank) DebtorWithBank()
    {
        Guid procedure = Guid.NewGuid(), debtor = Guid.NewGuid(), bank = Guid.NewGuid();
        _db.Insert("Deptor", ("deptor_id", debtor), ("name", "ООО Ромашка"));
        _db.Insert("ManagerProcedure", ("manproc_id", procedure), ("deptor_id", debtor));
        _db.Insert("Contact", ("contact_id", bank), ("type_id", DBCommon.GetGuid(DBCommon.ContactType.Bank)), ("lastname", "ПАО Банк"));
        return (procedure, debtor, bank);
    }

    Guid Account(Guid debtor, Guid bank, string number, long? purpose)
    {
        var id = Guid.NewGuid();
        _db.Insert("DeptorAccount", ("deptor_account_id", id), ("deptor_id", debtor), ("account_contact_id", bank),
            ("account", number), ("account_type", purpose), ("is_close", false), ("is_active", false));
        return id;
    }

    [Fact]
    public void An_account_without_a_purpose_is_offered_for_a_bank_statement()
    {
        var (procedure, debtor, bank) = DebtorWithBank();
        var plain = Account(debtor, bank, "40702810000000000001", null);

        using (var conn = _db.Open())
        {
            var importer = new App.DataExchange.BankStatementImporter(new BankStatementImport.BankStatementImporter(conn, procedure, Guid.NewGuid()), procedure, new Bridge());
            Assert.Equal(AccountTypeEnum.WithoutAppointment, importer.DebtorAccounts.Single(a => a.DebtorAccountId == plain).AccountType);
        }
    }

    /// <summary>The debtor accounts tab as the purpose editor sees it: editing is allowed, nothing else is asked.</summary>
    sealed class Tab : IDebtorAccountsTabContext, IDebtorAccountsTabBridge
    {
        public IDbConnection Conn { get; set; }
        public Guid ManprocId { get; set; }
        public Guid DebtorId { get; set; }
        public Guid ProcedureType { get; set; }
        public IDebtorAccountsTabBridge TabBridge => this;
        public DeptorAccountDS DebtorAccountDS { get; set; }
        public ContactDS BankContactDS { get; set; }
        public Form ParentForm => null;
        public bool CheckEditUserAccess(IWin32Window parentForm) => true;
        public bool CheckCreateUserAccess(IWin32Window parentForm) => throw new NotSupportedException();
        public bool CheckDeleteUserAccess(IWin32Window parentForm) => throw new NotSupportedException();
        public IDebtorAccountBridge GetDebtorAccountBridge() => throw new NotSupportedException();
        public string GetLicenseToken() => throw new NotSupportedException();
        public DateTime GetMaxSupportDate() => throw new NotSupportedException();
        public Guid GetCurrentAmaUserId() => throw new NotSupportedException();
        public Guid GetCurrentManprocId() => throw new NotSupportedException();
        public bool ShowDebtorBankCardsForm(Guid manprocId, Guid debtorId, Guid procedureTypeId, Form parentForm) => throw new NotSupportedException();
        public bool ShowFormDebtorAccountOperations(Guid manprocId, Guid debtorId, Guid procedureTypeId, int requestType, Form parentForm) => throw new NotSupportedException();
        public void ShowFormBankPacketRequest(Form parentForm) => throw new NotSupportedException();
        public void EVRONOOpenExportForm(Form parentForm, Guid manprocId) => throw new NotSupportedException();
    }

    [Fact]
    public void An_account_without_a_purpose_takes_its_first_purpose_beside_a_removed_account()
    {
        var (procedure, debtor, bank) = DebtorWithBank();
        var removed = Account(debtor, bank, "40702810000000000002", 2);
        var plain = Account(debtor, bank, "40702810000000000003", null);

        using (var conn = _db.Open())
        {
            DB.g_Connection = conn;
            try
            {
                // As on the tab: an account removed from the list stays in the table, marked deleted, until saved.
                var tab = new Tab { ManprocId = procedure, DebtorId = debtor, DebtorAccountDS = DeptorAccountBO.GetByDeptorId(debtor) };
                tab.DebtorAccountDS.DeptorAccount.Single(r => r.deptor_account_id == removed).Delete();
                var editor = new DebtorAccountPurposeEditor(tab) { SelectedDebtorAccountId = plain };
                Assert.True(editor.SetAccountPurpose((int)DBCommon.AccountTypeEnum.Main));
            }
            finally
            {
                DB.g_Connection = null;
            }
        }
        Assert.Equal(1, Convert.ToInt32(_db.Scalar("SELECT account_type FROM DeptorAccount WHERE deptor_account_id = @p0", plain)));
        Assert.Equal(0L, _db.Scalar("SELECT count(*) FROM DeptorAccount WHERE deptor_account_id = @p0", removed));
    }

    [Fact]
    public void Closing_the_debtors_last_open_procedure_closes_the_debtor()
    {
        Guid manager = Guid.NewGuid(), debtor = Guid.NewGuid(), type = Guid.NewGuid(), open = Guid.NewGuid();
        _db.Insert("Manager", ("manager_id", manager), ("lastname", "Иванов"));
        _db.Insert("Deptor", ("deptor_id", debtor), ("name", "ООО Лютик"));
        _db.Insert("ProcedureList", ("procedure_id", type), ("shortname", "КП"));
        _db.Insert("ManagerProcedure", ("manproc_id", Guid.NewGuid()), ("manager_id", manager), ("deptor_id", debtor), ("procedure_id", type), ("closed", true));
        _db.Insert("ManagerProcedure", ("manproc_id", open), ("manager_id", manager), ("deptor_id", debtor), ("procedure_id", type), ("closed", false));

        using (var conn = _db.Open())
            new App.Procedures.ProcedureCloser(conn).CloseProcedure(open);

        Assert.Equal(true, _db.Scalar("SELECT closed FROM Deptor WHERE deptor_id = @p0", debtor));
    }

    [Fact]
    public void A_new_work_group_gives_the_administrator_full_access_and_the_others_none()
    {
        Guid admin = Guid.NewGuid(), clerk = Guid.NewGuid();
        foreach (var (user, login) in new[] { (admin, "admin"), (clerk, "clerk") })
            _db.Insert("UserList", ("user_id", user), ("login", login), ("password", ""), ("fullname", login), ("accesslevel", 1),
                ("position", ""), ("email", ""), ("notify_about_task", false));
        // The administrator holds the top role in the common work group.
        _db.Insert("ProjectGroupUserRole", ("project_group_id", 1), ("user_id", admin), ("role_id", 1));

        int group;
        using (var conn = _db.Open())
            group = new ProjectGroupService(conn).AssignUserAccessLevels("Отдел банкротства", string.Empty);

        const string role = "SELECT role_id FROM ProjectGroupUserRole WHERE project_group_id = @p0 AND user_id = @p1";
        Assert.Equal(1, _db.Scalar(role, group, admin));
        Assert.Equal(5, _db.Scalar(role, group, clerk));
    }

    static Cell Text(string value) =>
        new Cell { DataType = CellValues.InlineString, InlineString = new InlineString(new Text(value)) };

    static void AddSheet(WorkbookPart workbook, Sheets sheets, uint id, params string[][] rows)
    {
        var part = workbook.AddNewPart<WorksheetPart>();
        var data = new SheetData();
        foreach (var row in rows)
            data.Append(new Row(row.Select(Text)));
        part.Worksheet = new Worksheet(data);
        sheets.Append(new Sheet { Id = workbook.GetIdOfPart(part), SheetId = id, Name = "Лист" + id });
    }

    [Fact]
    public void A_deposit_sheet_after_a_cover_sheet_is_read_column_by_column_page_by_page()
    {
        // An export tool's file: inline strings, no cell references, the list on the second sheet.
        string path = Path.Combine(Path.GetTempPath(), "deposits-" + Guid.NewGuid().ToString("N") + ".xlsx");
        using (var document = SpreadsheetDocument.Create(path, SpreadsheetDocumentType.Workbook))
        {
            var workbook = document.AddWorkbookPart();
            workbook.Workbook = new Workbook();
            var sheets = workbook.Workbook.AppendChild(new Sheets());
            AddSheet(workbook, sheets, 1, new[] { "Выгрузка депозитов" }, new[] { "Арбитражный суд" });
            AddSheet(workbook, sheets, 2,
                new[] { "ФИО должника", "ИНН", "Номер дела" },
                new[] { "Иванов Иван Иванович", "500100732259", "А40-12345/2023" },
                new[] { "Петров Пётр Петрович", "500100732260", "А40-54321/2023" });
        }
        try
        {
            var reader = new ExcelFileValidator();
            var first = reader.ReadDepositRows(path, 0, 1);
            Assert.Equal(2, first.TotalCount);
            var row = first.Data.Single();
            Assert.Equal(("Иванов Иван Иванович", "500100732259", "А40-12345/2023"), (row.DebtorFIO, row.DebtorINN, row.CaseNumber));
            Assert.Equal("Петров Пётр Петрович", reader.ReadDepositRows(path, 1, 1).Data.Single().DebtorFIO);
        }
        finally { File.Delete(path); }
    }

    [Fact]
    public void A_claims_pledge_links_survive_a_save_without_changes_and_come_back_when_chosen_again()
    {
        Guid claim = Guid.NewGuid(), item = Guid.NewGuid();
        using (var conn = _db.Open())
        {
            DB.g_Connection = conn;
            try
            {
                SelectionCollateralPropertyController.SaveDataInDB(claim, true, new[] { new SelectionInfo { ItemId = item, IsSelected = true } });

                // The claim form loads the selection, and the claim is saved again unchanged.
                var loaded = new[] { new SelectionInfo { ItemId = item } };
                SelectionCollateralPropertyController.CheckAndSetSelectionInDBByClaimId(loaded, claim);
                SelectionCollateralPropertyController.SaveDataInDB(claim, true, loaded);
                Assert.Equal(1L, _db.Scalar("SELECT count(*) FROM ItemListCreditorClaim WHERE claim_id = @p0", claim));

                // Saved once as not secured, then secured again with the same item chosen.
                SelectionCollateralPropertyController.SaveDataInDB(claim, false, loaded);
                loaded[0].IsSelected = true;
                SelectionCollateralPropertyController.SaveDataInDB(claim, true, loaded);
                Assert.Equal(1L, _db.Scalar("SELECT count(*) FROM ItemListCreditorClaim WHERE claim_id = @p0", claim));
            }
            finally
            {
                DB.g_Connection = null;
            }
        }
    }

    [Fact]
    public void A_building_claim_without_a_building_is_extracted_beside_one_with_its_building()
    {
        Guid manproc = Guid.NewGuid(), deptor = Guid.NewGuid(), manager = Guid.NewGuid(), creditor = Guid.NewGuid(),
            building = Guid.NewGuid(), registry = Guid.NewGuid();
        _db.Insert("Deptor", ("deptor_id", deptor), ("name", "ООО Застройщик"));
        _db.Insert("Manager", ("manager_id", manager), ("lastname", "Иванов"), ("firstname", "Иван"));
        _db.Insert("ManagerProcedure", ("manproc_id", manproc), ("deptor_id", deptor), ("manager_id", manager),
            ("procedure_id", DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedingsNew)));
        _db.Insert("Contact", ("contact_id", creditor), ("lastname", "ООО Дольщик"), ("type_id", new Guid("00000003-0000-0000-0000-000000000000")),
            ("post_index", "170000"), ("country", "Россия"), ("region1", "Тверская обл."), ("city", "Тверь"), ("a_address", "ул. Садовая, 1"),
            ("post_index2", ""), ("country2", ""), ("region2", ""), ("city2", ""), ("a_address2", ""));
        _db.Insert("Building", ("building_id", building), ("manproc_id", manproc), ("name", "Дом 1"), ("post_index", "170001"),
            ("province", "Тверская обл."), ("city", "Тверь"), ("address", "ул. Новая, 5"));
        _db.Insert("CreditorRegistry", ("registry_id", registry), ("contact_id", creditor), ("name", ""), ("manproc_id", manproc),
            ("queue", (short)100), ("part", (short)0), ("creditor_no", 1), ("date_in", new DateTime(2024, 1, 10)));
        foreach (var (claim, place) in new[] { (Guid.NewGuid(), (Guid?)building), (Guid.NewGuid(), null) })
            _db.Insert("CreditorClaim", ("claim_id", claim), ("root_id", claim), ("registry_id", registry), ("building_id", place),
                ("building_premise_info", "{\"premiseType\": 4}"), ("building_sum", 900000m), ("building_rest", 900000m), ("claim", "Договор № 3"),
                ("date_in", new DateTime(2024, 2, 1)), ("include", true));
        using (var conn = _db.Open())
        {
            DB.g_Connection = conn;
            try
            {
                var claims = new GARTARO.Data.CS.BuildingDeveloper.Document.ExtractFundController(creditor, manproc, false).GetItemsDataForDocument().Single().BuildingClaims;

                Assert.Equal(2, claims.Count);
                Assert.Single(claims, c => c.PremiseData.BuildingAddress != null && c.PremiseData.BuildingAddress.Contains("ул. Новая, 5"));
            }
            finally
            {
                DB.g_Connection = null;
            }
        }
    }
}
