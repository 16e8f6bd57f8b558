using System;
using System.IO;
using System.Windows.Forms;
using OBVEVO.Data;
using OBVEVO.Domain.Debtor;
using OBVEVO.Domain.Procedures;
using OBVEVO.WebForms.Helpers;
using Newtonsoft.Json;
using Xunit;
using MoveProcedureForm = CreditorClaims.MoveProcedureForm;
using ManProcMoveProcedure = OBVEVO.ManagerProcedureSerialization.ManProcMoveProcedure;
using ProcedureCreateForm = ManagerProcedureForms.ProcedureCreateForm;
using RegistrationChoice = ManagerProcedureForms.RegistrationChoice;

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
        _db.Insert("Manager", ("manager_id", _managerId), ("lastname", "Петров"), ("firstname", "Пётр"), ("middlename", "Петрович"));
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

    public void Dispose()
    {
        DB.g_Connection?.Dispose();
        DB.g_Connection = null;
        _db.Dispose();
    }
}
