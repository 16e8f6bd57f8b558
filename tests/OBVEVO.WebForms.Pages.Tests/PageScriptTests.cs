using System;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.Serialization;
using System.Threading;
using System.Windows.Forms;
using OBVEVO.Data;
using OBVEVO.Domain.Debtor;
using OBVEVO.Domain.FA.PhysBanruptcyDoc;
using OBVEVO.Domain.Procedures;
using OBVEVO.UIBase;
using OBVEVO.WebForms.Helpers;
using Newtonsoft.Json;
using Xunit;
using OutcomeForm = ManagerProcedureForms.OutcomeForm;
using IncomeForm = ManagerProcedureForms.AccountTransactionIncomeForm;
using TransferForm = CreditorClaims.AccountTransactionTransferForm;
using MassRepaymentForm2 = CreditorClaims.MassRepaymentForm2;
using MainController = ManagerProcedureForms.MainController;
using WorkspaceState = CreditorClaims.WorkspaceState;
using MoveProcedureForm = CreditorClaims.MoveProcedureForm;
using ManProcMoveProcedure = OBVEVO.ManagerProcedureSerialization.ManProcMoveProcedure;
using ProcedureCreateForm = ManagerProcedureForms.ProcedureCreateForm;
using RegistrationChoice = ManagerProcedureForms.RegistrationChoice;
using PersonFinancialAnalysisForm = ManagerProcedureForms.PersonFinancialAnalysisForm;
using CreditorsNotificationForm = ManagerProcedureForms.CreditorsNotificationForm;
using AssemblyController = ManagerProcedureForms.AssemblyController;

/// <summary>
/// The program's pages run with their forms as the forms show them (PageScript): the form, made as the program
/// makes it, is the page's window.external; a field is filled, the page's save pressed, and what the form took
/// (and saved in a database made from the schema) read back.
/// </summary>
public class PageScriptTests : IDisposable
{
    readonly SchemaDatabase _db = new SchemaDatabase();
    readonly Guid _managerId = Guid.NewGuid();

    public PageScriptTests()
    {
        _db.Insert("Manager", ("manager_id", _managerId), ("lastname", "Петров"), ("firstname", "Пётр"), ("middlename", "Петрович"), ("inn", "770000000001"));
        DB.g_Connection = _db.Open();
    }

    static string Page(string path) => path.Replace('\\', Path.DirectorySeparatorChar);

    object Scalar(string sql)
    {
        using (var conn = _db.Open())
        using (var cmd = conn.CreateCommand())
        {
            cmd.CommandText = sql;
            return cmd.ExecuteScalar();
        }
    }

    /// <summary>
    /// The main window's controller over the debtor's procedure, as MainForm2 makes it (without its constructor, whose
    /// registration with the window manager loads WPF): the forms read the current procedure from its state.
    /// </summary>
    void Select(Guid debtorId, Guid procedureTypeId)
    {
        var view = new BaseView();
        OBVEVO.Common.GAppContext.Instance.MainForm = new Form();
        var state = new WorkspaceState(view);
        var controller = (MainController)FormatterServices.GetUninitializedObject(typeof(MainController));
        typeof(AMABaseController).GetField("pView", BindingFlags.NonPublic | BindingFlags.Instance).SetValue(controller, view);
        typeof(AMABaseController).GetField("m_Inst", BindingFlags.NonPublic | BindingFlags.Static).SetValue(null, controller);
        view.Controller = controller;
        WorkspaceState.CurrentManagerId = _managerId;
        WorkspaceState.CurrentUser = new GARTARO.Domain.User { Id = Guid.NewGuid(), ManagerId = _managerId };
        state.ProcedureID = procedureTypeId;
        state.DebtorID = debtorId;
    }

    /// <summary>
    /// The procedure chosen in the list opens on the page; its type chosen, its court typed and «Создать» pressed, the
    /// form closes with the procedure to register (its court written to the contacts).
    /// </summary>
    [Fact]
    public void A_new_procedure_is_registered_with_the_type_and_court_set_on_the_page()
    {
        var chosen = new CourtProcedureInfo { ManagerId = _managerId, OrderNumber = "А40-1/2024",
            Debtor = new CourtDebtorInfo { ShortName = "ООО Ромашка", FullName = "ООО Ромашка", Inn = "7701000001" } };
        using (var form = new ProcedureCreateForm(chosen, _managerId, true, false))
        using (var page = new PageScript(Page(PathHelper.CreateProcedureHtmlPath), form))
        {
            Assert.Equal("А40-1/2024", page.Run("model.OrderNumber"));
            page.Choose("type", "Реализация имущества");
            page.Fill("CourtName", "Арбитражный суд города Москвы");
            page.Press("Создать");

            Assert.Empty(page.Boxes);
            Assert.Equal(DialogResult.OK, form.DialogResult);
            Assert.Equal(RegistrationChoice.RegisterProcedure, form._exitAction);
            Assert.Equal(new Guid("0000000a-0000-0000-0000-000000000000"), form.CourtProcInfo.ProcedureType);
            Assert.Equal("ООО Ромашка", form.CourtProcInfo.Debtor.ShortName);
            Assert.Equal(form.CourtProcInfo.CourtID, Scalar("SELECT contact_id FROM Contact WHERE lastname = 'Арбитражный суд города Москвы'"));
        }
    }

    /// <summary>
    /// A procedure of property realization moves to debt restructuring chosen on the page: OK hands the form the move
    /// with both types and the procedure's dates. (OkButton reads the move through the page's getContentFromForm in its
    /// own WebBrowser, which Mono's cannot script: the press reaches OkButton and fails there, and the move is read from
    /// the page as OkButton reads it.)
    /// </summary>
    [Fact]
    public void A_move_hands_the_form_the_new_type_chosen_on_the_page()
    {
        Guid debtorId = Guid.NewGuid(), manProcId = Guid.NewGuid();
        _db.Insert("Deptor", ("deptor_id", debtorId), ("name", "Иванов Иван Иванович"));
        _db.Insert("ManagerProcedure", ("manproc_id", manProcId), ("manager_id", _managerId), ("deptor_id", debtorId),
            ("procedure_id", new Guid("0000000a-0000-0000-0000-000000000000")), ("procedure_start", new DateTime(2024, 2, 1)));
        using (var form = new MoveProcedureForm(manProcId))
        using (var page = new PageScript(Page(PathHelper.ManagerProcedureMove), form))
        {
            page.Choose("type", "Реструктуризация долгов");
            Assert.Contains("BrowserExtension", Record.Exception(() => page.Press("ОК")).GetBaseException().StackTrace);

            Assert.Empty(page.Boxes);
            var move = JsonConvert.DeserializeObject<ManProcMoveProcedure>(page.Run("window.getContentFromForm()"));
            Assert.Equal(new Guid("00000009-0000-0000-0000-000000000000"), move.NewProcedureType.TypeId);
            Assert.Equal(new Guid("0000000a-0000-0000-0000-000000000000"), move.CurrentProcedureType.TypeId);
            Assert.Equal("01.02.2024", move.BeginFoundation.DocDate);
        }
    }

    /// <summary>
    /// A claim repaid from the page: its sum typed, the debtor's bank account and the account group chosen from the
    /// form's lists, confirmed outcomes: the repayment is in the claim's history and the outcome on the chosen accounts.
    /// </summary>
    [Fact]
    public void A_mass_repayment_pays_the_typed_sum_from_the_chosen_accounts()
    {
        Guid debtorId = Guid.NewGuid(), manProcId = Guid.NewGuid(), bankId = Guid.NewGuid(), bankAccountId = Guid.NewGuid(), groupId = Guid.NewGuid();
        Guid creditorId = Guid.NewGuid(), registryId = Guid.NewGuid(), claimId = Guid.NewGuid(), type = new Guid("00000006-0000-0000-0000-000000000000");
        _db.Insert("Deptor", ("deptor_id", debtorId), ("name", "ООО Должник"));
        _db.Insert("ManagerProcedure", ("manproc_id", manProcId), ("manager_id", _managerId), ("deptor_id", debtorId), ("procedure_id", type));
        _db.Insert("Account", ("account_id", Guid.NewGuid()), ("manproc_id", manProcId), ("account_name", "Собственные средства АУ"), ("account_group", 0));
        _db.Insert("Account", ("account_id", groupId), ("manproc_id", manProcId), ("account_name", "Основной счёт"), ("account_group", 1));
        _db.Insert("Contact", ("contact_id", bankId), ("lastname", "ПАО Банк"));
        _db.Insert("DeptorAccount", ("deptor_account_id", bankAccountId), ("deptor_id", debtorId), ("account_contact_id", bankId),
            ("account", "40702810000000000001"), ("account_type", 1));
        _db.Insert("Contact", ("contact_id", creditorId), ("lastname", "ООО Кредитор"));
        _db.Insert("CreditorRegistry", ("registry_id", registryId), ("root_id", registryId), ("manproc_id", manProcId), ("contact_id", creditorId), ("queue", 3), ("part", 2));
        _db.Insert("CreditorClaim", ("claim_id", claimId), ("root_id", claimId), ("registry_id", registryId), ("claim_sum", 1000m),
            ("include", true), ("is_archive", false), ("date_in", new DateTime(2024, 1, 10)));
        Select(debtorId, type);
        using (var form = new MassRepaymentForm2(manProcId, type, debtorId))
        using (var page = new PageScript(Page(PathHelper.MassRepaymentHtmlPath), form))
        {
            page.Fill("WillBeRepaid", "300");
            page.Choose("account", "40702810000000000001");
            page.Choose("group", "Основной счёт");
            page.Choose("outcomes", "подтверждённые");
            page.Press("Погасить");

            Assert.Equal(new[] { "Провести погашение требований?" }, page.Boxes);
            Assert.Equal(300m, Scalar($"SELECT sum_paid FROM CreditorClaimHistory WHERE claim_id = '{claimId}'"));
            Assert.Equal(bankAccountId, Scalar($"SELECT deptor_account_id FROM AccountTransaction WHERE account_id = '{groupId}' AND amount = -300"));
        }
    }

    /// <summary>
    /// A new outcome: its sum typed, its account, kind, debtor's bank account and payee chosen from the form's lists: the
    /// transaction is saved on them (in the program's Russian culture, as its start sets it, which reads the page's dd.MM.yyyy date).
    /// </summary>
    [Fact]
    public void A_new_outcome_is_saved_with_the_sum_typed_and_the_items_chosen()
    {
        Guid debtorId = Guid.NewGuid(), manProcId = Guid.NewGuid(), accountId = Guid.NewGuid(), bankId = Guid.NewGuid(), bankAccountId = Guid.NewGuid();
        var type = new Guid("00000006-0000-0000-0000-000000000000");
        _db.Insert("Deptor", ("deptor_id", debtorId), ("name", "ООО Должник"));
        _db.Insert("ManagerProcedure", ("manproc_id", manProcId), ("manager_id", _managerId), ("deptor_id", debtorId), ("procedure_id", type));
        _db.Insert("Account", ("account_id", accountId), ("manproc_id", manProcId), ("account_name", "Основной счёт"), ("account_group", 1));
        _db.Insert("Contact", ("contact_id", bankId), ("lastname", "ПАО Банк"));
        _db.Insert("DeptorAccount", ("deptor_account_id", bankAccountId), ("deptor_id", debtorId), ("account_contact_id", bankId),
            ("account", "40702810000000000001"), ("account_type", 1));
        _db.Insert("AccountCategory", ("category_id", Guid.NewGuid()), ("category_name", "Почтовые расходы"), ("category_type", "E"));
        _db.Insert("Contact", ("contact_id", Guid.NewGuid()), ("lastname", "ООО Почта"), ("type_id", new Guid("00000003-0000-0000-0000-000000000000")));
        // The contact lists (CreditorMapper) read every text of a contact unchecked; the program's contacts hold them.
        Scalar("DO $$ DECLARE c text; BEGIN FOR c IN SELECT column_name FROM information_schema.columns WHERE table_name = 'contact' " +
            "AND data_type IN ('character varying', 'text') LOOP EXECUTE format('UPDATE Contact SET %I = '''' WHERE %I IS NULL', c, c); END LOOP; " +
            "UPDATE Contact SET type_id = '00000006-0000-0000-0000-000000000000' WHERE type_id IS NULL; END $$");
        Select(debtorId, type);
        using (var form = new OutcomeForm(manProcId, Guid.Empty, null))
        using (var page = new PageScript(Page(PathHelper.AccountTransactionOutcomePath), form))
        {
            page.Fill("sum", "250");
            page.Choose("account", "Основной счёт");
            page.Choose("type", "Почтовые расходы");
            page.Choose("bankAccount", "40702810000000000001");
            page.Choose("recipient", "ООО Почта");
            var culture = Thread.CurrentThread.CurrentCulture;
            Thread.CurrentThread.CurrentCulture = new CultureInfo("ru-RU");
            try { page.Press("Сохранить"); }
            finally { Thread.CurrentThread.CurrentCulture = culture; }

            Assert.Empty(page.Boxes);
            Assert.Equal(-250m, Scalar($"SELECT amount FROM AccountTransaction WHERE account_id = '{accountId}' AND category = 'Почтовые расходы' " +
                $"AND deptor_account_id = '{bankAccountId}' AND payer = 'ООО Почта'"));
        }
    }

    /// <summary>The income and transfer forms serve only the base form's members: the page shows the form's name and version and closes it.</summary>
    [Theory]
    [InlineData("income")]
    [InlineData("transfer")]
    public void The_income_and_transfer_pages_show_their_form_and_close_it(string page)
    {
        Select(Guid.Empty, Guid.Empty);
        using (var form = page == "income" ? (OBVEVO.WebForms.WebBrowserFormBase)new IncomeForm(Guid.Empty) : new TransferForm(Guid.Empty))
        using (var script = new PageScript(Page(page == "income" ? PathHelper.AccountTransactionIncomePath : PathHelper.AccountTransactionTransferPath), form))
        {
            form.Show();
            Assert.Equal(form.GetFormName() + " " + form.GetVersion(), script.Run("el('version').textContent"));
            script.Press("Закрыть");
            Assert.True(form.IsDisposed);
        }
    }

    /// <summary>
    /// A citizen's financial analysis: the deposit of the procedure and the living wages typed on the page reach the
    /// report's model (DebtorPersonParamsFAModel), read from the page's model as the form's OK hands it to the report.
    /// </summary>
    [Fact]
    public void The_financial_analysis_report_gets_the_living_wages_and_the_deposit()
    {
        Guid debtorId = Guid.NewGuid(), manProcId = Guid.NewGuid(), type = new Guid("0000000a-0000-0000-0000-000000000000");
        _db.Insert("Deptor", ("deptor_id", debtorId), ("name", "Иванов Иван Иванович"), ("json", "{}"), ("is_pensioner", false),
            ("is_employable", true), ("use_fact_region_for_living_wage", false));
        _db.Insert("ManagerProcedure", ("manproc_id", manProcId), ("manager_id", _managerId), ("deptor_id", debtorId), ("procedure_id", type),
            ("info_about_deposit", "{\"наДепозитПеречислено\": 25000}"));
        Select(debtorId, type);
        using (var form = new PersonFinancialAnalysisForm(debtorId, manProcId, type))
        using (var page = new PageScript(Page(PathHelper.FaPersonParamsIndexPath), form))
        {
            page.Fill("livingWageForDebtor", "15000,50");
            page.Fill("livingWageForDependent", "14000");

            var report = JsonConvert.DeserializeObject<DebtorPersonParamsFAModel>(page.Run("GetFAPersonParamsModel()"));
            Assert.Equal("2", report.WorkerCategory);
            Assert.Equal("15000.50", report.LivingWageForDebtor);
            Assert.Equal("14000", report.LivingWageForDependent);
            Assert.Equal("25000", report.CurrentDepositValue);
        }
    }

    /// <summary>
    /// The notices' folder: the form's folder dialog answers later through window.externalObj.success with the id it
    /// returned at once; the chosen folder, not the id, stands in the folder field.
    /// </summary>
    [Fact]
    public void The_folder_chosen_for_the_creditors_notices_lands_in_the_folder_field()
    {
        Guid debtorId = Guid.NewGuid(), manProcId = Guid.NewGuid(), type = new Guid("00000006-0000-0000-0000-000000000000");
        _db.Insert("Deptor", ("deptor_id", debtorId), ("name", "ООО Должник"));
        _db.Insert("ManagerProcedure", ("manproc_id", manProcId), ("manager_id", _managerId), ("deptor_id", debtorId), ("procedure_id", type),
            ("manager_email", ""));
        Select(debtorId, type);
        using (var form = new CreditorsNotificationForm(manProcId, _managerId, debtorId, type))
        using (var page = new PageScript(Page(PathHelper.CreditorsNotificationForm), form))
        {
            var folder = page.Run("el('folder').value");
            page.Press("Выбрать папку");
            Assert.Equal(folder, page.Run("el('folder').value"));
            // The form's worker reads the procedure's folder from the database, then shows the folder dialog: the dialog is
            // cancelled once it is up, so that the worker is done with the connection before the test closes it.
            Form dialog = null;
            Assert.True(SpinWait.SpinUntil(() => (dialog = Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.GetType().Name == "DialogForm")) != null, 10000));
            dialog.DialogResult = DialogResult.Cancel;
            Assert.True(SpinWait.SpinUntil(() => !dialog.Visible, 10000));

            page.Run("window.externalObj.success(Object.keys(pending)[0], '/home/user/notices')");
            Assert.Equal("/home/user/notices", page.Run("el('folder').value"));
        }
    }

    /// <summary>
    /// The creditors' meetings page with the view the section opens (132 AssemblyContentView over the AssemblyController,
    /// made without its constructor, whose registration with the window manager loads WPF) after the program's start
    /// (Program.Configure, the Russian culture): the manager's reception hours open in the page's fields and «Время приёма» saves them as
    /// typed (09:30, as the view writes it); a data mart the manager cannot reach ("False") offers none of its buttons. (The view's
    /// CheckDatamartConnection reads the current licence first, which no test holds: here it answers as it does when
    /// the authorisation fails.)
    /// </summary>
    [Fact]
    public void The_meeting_page_saves_the_managers_reception_hours_and_offers_no_data_mart_it_cannot_reach()
    {
        Guid debtorId = Guid.NewGuid(), type = new Guid("00000006-0000-0000-0000-000000000000");
        _db.Insert("Deptor", ("deptor_id", debtorId), ("name", "ООО Должник"));
        _db.Insert("ManagerProcedure", ("manproc_id", Guid.NewGuid()), ("manager_id", _managerId), ("deptor_id", debtorId), ("procedure_id", type));
        Scalar($"UPDATE Manager SET reception_time_begin = '2024-01-01 09:30', reception_time_end = '2024-01-01 19:00', default_post_address = 0, phone = '' WHERE manager_id = '{_managerId}'");
        Select(debtorId, type);
        var state = (WorkspaceState)AMABaseController.Instance.View.State;
        state.CurrentSection = "AssemblyCreditorSection";
        var controller = (AssemblyController)FormatterServices.GetUninitializedObject(typeof(AssemblyController));
        typeof(AMABaseController).GetField("pView", BindingFlags.NonPublic | BindingFlags.Instance).SetValue(controller, AMABaseController.Instance.View);
        AssemblyController.AssemblyControllerInstance = controller;
        typeof(WorkspaceState).Assembly.GetType("ManagerProcedureForms.Program").GetMethod("Configure", BindingFlags.NonPublic | BindingFlags.Static).Invoke(null, null);
        var culture = Thread.CurrentThread.CurrentCulture;
        Thread.CurrentThread.CurrentCulture = new CultureInfo("ru-RU");
        try
        {
            using (var view = new MeetingViewWithoutDatamart())
            {
                state.ContentView = view;
                using (var page = new PageScript(Page(PathHelper.AssemblyIndex), view))
                {
                    Assert.Equal("09:30", page.Run("el('reception').getElementsByTagName('input')[0].value"));
                    page.Fill("конец", "18:30");
                    page.Press("Время приёма");

                    Assert.Equal("09:30-18:30", Scalar($"SELECT to_char(reception_time_begin, 'HH24:MI-') || to_char(reception_time_end, 'HH24:MI') FROM Manager WHERE manager_id = '{_managerId}'"));
                    Assert.DoesNotContain("На сайт", page.Run("el('efrsb').textContent"));
                }
            }
        }
        finally
        {
            Thread.CurrentThread.CurrentCulture = culture;
        }
    }

    class MeetingViewWithoutDatamart : Assembly.Views.AssemblyContentView
    {
        public new string CheckDatamartConnection() => "False";
    }

    /// <summary>
    /// The EFRSB message of a procedure with none saved (032 FormFedresursMessagePrepare with 132's PrepareBridge): the page
    /// opens on the message made from the parts the form hands over; the text the manager types stays through a part
    /// dialog's answer (window.externalObj.success, then the page's reload) and «Опубликовать» hands the form that text.
    /// </summary>
    [Fact]
    public void The_efrsb_message_is_made_from_the_parts_and_the_typed_text_is_published()
    {
        Guid debtorId = Guid.NewGuid(), manProcId = Guid.NewGuid(), courtId = Guid.NewGuid();
        _db.Insert("Deptor", ("deptor_id", debtorId), ("name", "ООО Ромашка"), ("inn", "7701000001"));
        _db.Insert("Contact", ("contact_id", courtId), ("lastname", "Арбитражный суд города Москвы"), ("region1", "г. Москва"), ("city", ""), ("a_address", "ул. Большая Тульская, д. 17"));
        _db.Insert("ManagerProcedure", ("manproc_id", manProcId), ("manager_id", _managerId), ("deptor_id", debtorId), ("contact_id", courtId),
            ("procedure_id", new Guid("00000006-0000-0000-0000-000000000000")), ("procedure_start", new DateTime(2024, 2, 1)), ("verdict_def_id", "А40-1/2024"),
            ("beginfoundation", (short)0), ("appointfoundation", (short)0), ("begin_foundation_court", ""), ("appoint_foundation_court", ""));
        Scalar($"UPDATE Manager SET sex = true, c_address = '101000, г. Москва, а/я 1' WHERE manager_id = '{_managerId}'");
        using (var form = new GARTARO.Data.CS.FedresursMessages.FormFedresursMessagePrepare(OBVEVO.Data.BO.ManagerProcedureBO.GetByManProcId(manProcId), new ManagerProcedureForms.PrepareBridge()))
        using (var page = new PageScript(Page(PathHelper.FedresursMessagePreparePath), form))
        {
            var made = page.Run("el('text').value");
            Assert.Contains("по делу № А40-1/2024", made);
            Assert.Contains("Адрес для направления корреспонденции конкурсному управляющему: 101000, г. Москва, а/я 1.", made);

            page.Run("el('text').value = 'Текст управляющего'");
            page.Press("Должник");
            page.Run("window.externalObj.success(Object.keys(pending)[0], '{}')");
            page.Press("Опубликовать");

            Assert.Equal(DialogResult.OK, form.DialogResult);
            Assert.Equal("Текст управляющего", form.MessageData.Message.EditedText);
        }
    }

    public void Dispose()
    {
        typeof(AMABaseController).GetField("m_Inst", BindingFlags.NonPublic | BindingFlags.Static).SetValue(null, null);
        DB.g_Connection?.Dispose();
        DB.g_Connection = null;
        _db.Dispose();
    }

    /// <summary>
    /// A new premise (its fields empty): the area and the cost typed with a decimal comma, as typed in Russian, reach the
    /// form as those numbers.
    /// </summary>
    [Fact]
    public void A_new_premise_takes_its_area_and_cost_typed_with_a_decimal_comma()
    {
        using (var form = new GARTARO.Data.CS.BuildingDeveloper.Premise.FormPremiseProps())
        using (var page = new PageScript(Page(PathHelper.PremiseProps), form))
        {
            page.Fill("area", "54,3");
            page.Fill("contractCost", "1500,50");
            page.Press("ОК");

            Assert.Equal(54.3f, form.PremiseFormInfo.Area);
            Assert.Equal(1500.50m, form.PremiseFormInfo.ContractCost);
        }
    }

    /// <summary>A script run in the page as the forms' BrowserExtension.InvokeScript runs it (strict, as the body of a function).</summary>
    static string Invoke(PageScript page, string script) =>
        page.Run("(function () { 'use strict'; function execute() { " + script + " } return execute(); }());");

    /// <summary>
    /// A procedure moved to another type (ManagerProcedureForm.FillTabsForMove): the card reads its main tab, hands it back with
    /// the new type through window.setContentForTab, and what CollectTabData reads then carries the new type and what was typed
    /// after it. The tab's bridge is the card's MainTabExternal over the procedure's rows; the card itself hosts WPF controls,
    /// which Mono cannot load, so its calls into the page are made here as it makes them.
    /// </summary>
    [Fact]
    public void A_moved_procedures_main_tab_keeps_the_new_type_the_card_hands_it()
    {
        Guid debtorId = Guid.NewGuid(), realization = new Guid("0000000a-0000-0000-0000-000000000000"), restructuring = new Guid("00000009-0000-0000-0000-000000000000");
        _db.Insert("Deptor", ("deptor_id", debtorId), ("name", "Иванов Иван Иванович"), ("fullname", "Иванов Иван Иванович"));
        _db.Insert("ManagerProcedure", ("manproc_id", Guid.NewGuid()), ("manager_id", _managerId), ("deptor_id", debtorId), ("procedure_id", realization),
            ("procedure_status", (short)0), ("is_iomanager", false), ("beginFoundation", (short)0), ("appointFoundation", (short)0), ("deceased_foundation", (short)0));
        var procedure = OBVEVO.Data.BO.ManagerProcedureBO.GetById(_managerId, realization, debtorId).ManagerProcedure[0];
        using (var card = new ProcedureCard())
        using (var page = new PageScript(Page(PathHelper.ManagerProcedureProps), new ManagerProcedureForms.MainTabExternal(card, procedure,
            OBVEVO.Data.BO.DeptorBO.GetById(debtorId).Deptor[0], OBVEVO.Data.BO.ManagerBO.GetById(_managerId).Manager[0])))
        {
            var tab = JsonConvert.DeserializeObject<OBVEVO.ManagerProcedureSerialization.ManProcGeneralTab>(Invoke(page, "return window.getContentFromTab();"));
            tab.ProcedureType = new OBVEVO.ManagerProcedureSerialization.ManProcProcedureType { TypeId = restructuring, Title = "Реструктуризация долгов" };
            Invoke(page, string.Format("{0}({1});", "window.setContentForTab", JsonConvert.SerializeObject(tab)));
            page.Fill("courtCaseNumber", "А40-2/2024");

            var collected = JsonConvert.DeserializeObject<OBVEVO.ManagerProcedureSerialization.ManProcGeneralTab>(Invoke(page, "return window.getContentFromTab();"));
            Assert.Equal(restructuring, collected.ProcedureType.TypeId);
            Assert.Equal("А40-2/2024", collected.CourtCaseNumber);
        }
    }

    /// <summary>
    /// The manager's registration (ManagerSearchForm2 in its full mode, its ManagerSearchBridge as the page's window.external):
    /// the trial manager, which the bridge gives as plain text (its own "Тестов Тест Тестович 999999" where the licence server
    /// is not reached), stands in the manager's fields, and the page's buttons are there.
    /// </summary>
    [Fact]
    public void The_registration_page_opens_on_the_trial_managers_name_and_number()
    {
        using (var form = new ManagerProcedureForms.ManagerSearchForm2())
        {
            form.CreateControl();
            using (var page = new PageScript(Page(PathHelper.ManagerSearchIndexPath), ((WebBrowser)form.Controls["WebBrowser1"]).ObjectForScripting))
            {
                Assert.Equal("Тестов Тест Тестович", page.Run("el('manager').getElementsByTagName('input')[0].value"));
                Assert.Equal("Тестов,Тест,Тестович,999999", page.Run("[manager.lastName, manager.firstName, manager.middleName, manager.efrsb_numb].join()"));
                Assert.Contains("Сохранить", page.Run("el('buttons').textContent"));
            }
        }
    }

    /// <summary>The card as its tabs' bridges reach it (IManagerProcedureForm).</summary>
    class ProcedureCard : Form, OBVEVO.WebForms.Interfaces.IManagerProcedureForm
    {
        public void OpenKadArbitr(string caseNumber) { }
        public void OpenModalBackgroundForm(OBVEVO.WebForms.Model.BwFormArgs bwArgs) { }
        public void DeleteProcedure() { }
        public void ReCreateActions() { }
        public void SetTabReady(string tabName) { }
        public IWin32Window GetFormAsOwner() => this;
    }

    /// <summary>
    /// A bank card opened from the debtor's accounts tab (140 DebtorCardForm, whose card names its dates dateOpCard and
    /// dateOpcardStatus) and saved unchanged keeps the date it was issued and the date of its status.
    /// </summary>
    [Fact]
    public void A_bank_card_saved_from_the_accounts_tab_keeps_its_issue_and_status_dates()
    {
        Guid debtorId = Guid.NewGuid(), cardId = Guid.NewGuid();
        _db.Insert("Deptor", ("deptor_id", debtorId), ("name", "Иванов Иван Иванович"));
        _db.Insert("DebtorBankCard", ("card_id", cardId), ("debtor_id", debtorId), ("bank_name", "ПАО Банк"), ("bank_address", ""), ("account_num", ""),
            ("card_num", "1234"), ("card_exp_date", ""), ("comments", ""), ("card_status", (short)2), ("is_virtual", false), ("transfer_date", new DateTime(2024, 3, 1)), ("status_changed_date", new DateTime(2024, 4, 2)));
        using (var form = new CreditorClaims.DebtorCardForm(debtorId, Guid.Empty, _managerId, cardId, false, true))
        using (var page = new PageScript(Page(PathHelper.DebtorCardPropsIndexPath), form))
        {
            page.Press("Сохранить");

            Assert.Equal(new DateTime(2024, 3, 1), Scalar($"SELECT transfer_date FROM DebtorBankCard WHERE card_id = '{cardId}'"));
            Assert.Equal(new DateTime(2024, 4, 2), Scalar($"SELECT status_changed_date FROM DebtorBankCard WHERE card_id = '{cardId}'"));
        }
    }
}
