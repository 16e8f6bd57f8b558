using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.IO.Pipes;
using System.Linq;
using System.Text;
using System.Threading.Tasks;
using GARTARO.BackgroundTasks.Controllers;
using GARTARO.BackgroundTasks.DAO;
using Newtonsoft.Json;
using OBVEVO.Domain.BackgroundTasks;
using OBVEVO.Domain.BackgroundTasks.Operation;
using OBVEVO.Domain.MassReport;
using OBVEVO.SharpUtils;
using Xunit;

/// <summary>
/// The background-tasks console started as its own process and driven over its named pipe the way
/// the program's client does: one JSON line per message.
/// </summary>
public class ConsolePipeTests : IClassFixture<SchemaDatabase>
{
    readonly SchemaDatabase _db;

    public ConsolePipeTests(SchemaDatabase db)
    {
        _db = db;
        _db.WriteSettings();
    }

    static void Send(StreamWriter writer, BackgroundTasksPipeEventType eventType, object payload) =>
        writer.WriteLine(JsonConvert.SerializeObject(new BackgroundTasksPipeMessage { EventType = eventType, JsonPayload = JsonConvert.SerializeObject(payload) }));

    /// <summary>
    /// Starts the console, hands it the author's tasks over the pipe and returns the statuses the
    /// runner sent for the task, up to Completed or Error; then shuts the console down.
    /// </summary>
    static async Task<TaskCurrentStatusType[]> RunConsole(Guid author, Guid taskId)
    {
        var console = Process.Start(new ProcessStartInfo("mono", "AMA.BackgroundTasks.ConsoleApp.exe")
        {
            WorkingDirectory = AppContext.BaseDirectory,
            UseShellExecute = false,
            RedirectStandardOutput = true,
            RedirectStandardError = true
        });
        console.OutputDataReceived += (s, e) => { };
        console.ErrorDataReceived += (s, e) => { };
        console.BeginOutputReadLine();
        console.BeginErrorReadLine();
        try
        {
            using (var pipe = new NamedPipeClientStream(".", BackgroundTasksPipeMessage.PIPE_NAME, PipeDirection.InOut, PipeOptions.Asynchronous))
            {
                pipe.Connect(15000);
                var writer = new StreamWriter(pipe, new UTF8Encoding(false)) { AutoFlush = true };
                var reader = new StreamReader(pipe, new UTF8Encoding(false), true, 1024, true);
                Send(writer, BackgroundTasksPipeEventType.RunTasksWorker, new TasksWorkerInfo { AuthorId = author });

                // Each status the runner sets reaches the client as UpdateViewForNewData with the task.
                var statuses = new List<TaskCurrentStatusType>();
                while (!statuses.Contains(TaskCurrentStatusType.Error) && !statuses.Contains(TaskCurrentStatusType.Completed))
                {
                    var line = reader.ReadLineAsync();
                    Assert.True(await Task.WhenAny(line, Task.Delay(60000)) == line, "no message from the console");
                    var message = JsonConvert.DeserializeObject<BackgroundTasksPipeMessage>(await line);
                    var info = JsonConvert.DeserializeObject<BackgroundTasksInfo>(message.JsonPayload);
                    if (message.EventType == BackgroundTasksPipeEventType.UpdateViewForNewData && info.Id == taskId)
                        statuses.Add(info.TaskCurrentStatus);
                }

                Send(writer, BackgroundTasksPipeEventType.Shutdown, null);
                Assert.True(console.WaitForExit(15000), "the console did not exit on Shutdown");
                return statuses.Distinct().ToArray();
            }
        }
        finally
        {
            if (!console.HasExited)
                console.Kill();
        }
    }

    static BackgroundTasksInfo Queue(Guid author, TaskOperationType type, Guid manProcId, ReportStatus target = ReportStatus.None)
    {
        var report = new GenerationReportAU
        {
            ManagerProcedures = new Dictionary<Guid, ManagerProcedureInfo> { { manProcId, new ManagerProcedureInfo { ManProcId = manProcId } } },
            ReportDate = DateTime.Now,
            AssignedReportStatus = target
        };
        var task = BackgroundTasksController.NewInfo(author, type, report);
        BackgroundTasksDAO.DoInsert(task);
        return task;
    }

    /// <summary>A personal bankruptcy (property realisation) of a person, as the mass report lists them.</summary>
    Guid PersonalProcedure()
    {
        var manager = Guid.NewGuid();
        _db.Insert("Manager", ("manager_id", manager), ("firstname", "Пётр"), ("lastname", "Сидоров"), ("middlename", "Ильич"),
            ("default_post_address", 2), ("c_address", "Москва, а/я 1"));
        var manproc = _db.Procedure(manager, "Иванов Иван Иванович", 10);
        using (var conn = _db.Open())
        using (var cmd = conn.CreateCommand())
        {
            cmd.CommandText = "UPDATE Deptor SET category = 'Физическое лицо', first_name = 'Иван', last_name = 'Иванов', middle_name = 'Иванович', fullname = 'Иванов Иван Иванович', deregistred = false, sex = true, " +
                "post_index = '101000', region1 = 'Москва', city = 'Москва', a_address = 'ул. Тверская, 1', post_index2 = '101000', region2 = 'Москва', city2 = 'Москва', a_address2 = 'ул. Тверская, 1'" +
                " WHERE deptor_id = (SELECT deptor_id FROM ManagerProcedure WHERE manproc_id = @p)";
            cmd.Parameters.AddWithValue("p", manproc);
            cmd.ExecuteNonQuery();
            cmd.CommandText = "UPDATE ManagerProcedure SET manager_email = 'au@example.test', contact_id = @p, assigned_manager_date = procedure_start, beginFoundation = 0, appeals = '[]', measure = '[]', registry_report_data = '{}', is_iomanager = false WHERE manproc_id = @p";
            cmd.ExecuteNonQuery();
        }
        return manproc;
    }

    /// <summary>The file store (FMPATH of settings.config) the console keeps the reports in.</summary>
    string FileStore()
    {
        var store = Path.Combine(Path.GetTempPath(), _db.Name + "_fm");
        var settings = Path.Combine(Environment.GetEnvironmentVariable("APPDATA"), "EvvoTo", "AMA", "settings.config");
        var text = File.ReadAllText(settings);
        if (!text.Contains("<FMPATH>"))
            File.WriteAllText(settings, text.Replace("</Settings>", "<FMPATH>" + store + "</FMPATH></Settings>"));
        return Directory.CreateDirectory(store).FullName;
    }

    [Fact]
    public async Task Generation_job_ends_in_error_when_no_procedure_of_the_task_is_in_the_database()
    {
        var author = Guid.NewGuid();
        var task = Queue(author, TaskOperationType.GenerationReportAU, Guid.NewGuid());

        Assert.Equal(new[] { TaskCurrentStatusType.Executing, TaskCurrentStatusType.Error }, await RunConsole(author, task.Id));
        Assert.Equal(TaskCurrentStatusType.Error, BackgroundTasksDAO.GetById(task.Id).TaskCurrentStatus);
    }

    [Fact]
    public async Task Generation_job_makes_the_procedures_Word_report_and_stores_it_for_editing()
    {
        // The report is rendered by the template script the program ships (html/Forms/BackgroundTasks/scripts/managerReportAU.js).
        var store = FileStore();
        var author = Guid.NewGuid();
        var manproc = PersonalProcedure();
        // The quarter's row the Word report scheduler (026) puts in the background before it queues the task.
        var quarter = QuarterHelper.GetQuarterByDate(DateTime.Now);
        _db.Insert("Report", ("manproc_id", manproc), ("period_start_date", quarter.StartDate), ("period_end_date", quarter.EndDate),
            ("status", ((int)ReportStatus.BackgroundProcessing).ToString()));
        var task = Queue(author, TaskOperationType.GenerationReportAU, manproc);

        Assert.Equal(new[] { TaskCurrentStatusType.Executing, TaskCurrentStatusType.Completed }, await RunConsole(author, task.Id));
        Assert.Equal(1L, _db.Scalar("SELECT count(*) FROM Report WHERE manproc_id = @p0", manproc));
        var fileName = (string)_db.Scalar("SELECT file_name FROM Report WHERE manproc_id = @p0 AND status = '1'", manproc);
        Assert.EndsWith("кв_Иванов_ИИ_РИ", fileName);
        // Word (the stand-in) saves the rendered page as a Word document.
        using (var report = new System.IO.Compression.ZipArchive(File.OpenRead(Assert.Single(Directory.GetFiles(store, fileName + ".doc", SearchOption.AllDirectories)))))
        using (var body = new StreamReader(report.GetEntry("word/document.xml").Open()))
            Assert.Contains("Иванов Иван Иванович", body.ReadToEnd());
    }

    [Fact]
    public async Task Sending_job_takes_the_quarters_stored_report_step_by_step_to_the_assigned_status()
    {
        var author = Guid.NewGuid();
        var manproc = PersonalProcedure();
        var quarter = QuarterHelper.GetQuarterByDate(DateTime.Now);
        _db.Insert("Report", ("manproc_id", manproc), ("period_start_date", quarter.StartDate), ("period_end_date", quarter.EndDate),
            ("status", "1"), ("stored_date", quarter.StartDate), ("file_name", "2024_1кв_Иванов_ИИ_РИ"), ("attachments", "[]"));
        var task = Queue(author, TaskOperationType.SendingReportToCreditorsViaEmail, manproc, ReportStatus.Sent);

        Assert.Equal(new[] { TaskCurrentStatusType.Executing, TaskCurrentStatusType.Completed }, await RunConsole(author, task.Id));
        // Ready, Approved and Sent each leave their date on the way.
        Assert.Equal(1L, _db.Scalar("SELECT count(*) FROM Report WHERE manproc_id = @p0 AND status = '4' AND ready_date IS NOT NULL" +
            " AND approve_date IS NOT NULL AND sent_date IS NOT NULL AND creditor_sent_date IS NULL", manproc));
    }

    [Fact]
    public async Task Creditor_email_job_converts_the_report_to_PDF_for_the_registrys_creditors_and_leaves_it_Sent_when_the_mail_module_is_missing()
    {
        var author = Guid.NewGuid();
        var manproc = PersonalProcedure();
        var quarter = QuarterHelper.GetQuarterByDate(DateTime.Now);
        _db.Insert("Report", ("manproc_id", manproc), ("period_start_date", quarter.StartDate), ("period_end_date", quarter.EndDate),
            ("status", "4"), ("stored_date", quarter.StartDate), ("file_name", "2024_1кв_Иванов_ИИ_РИ"), ("attachments", "[]"));
        var reports = Directory.CreateDirectory(Path.Combine(FileStore(), "Документы Сидоров ПИ", "Иванов Иван Иванович, РИ", "Отчеты")).FullName;
        File.WriteAllText(Path.Combine(reports, "2024_1кв_Иванов_ИИ_РИ.doc"), "<html><body><p>Отчёт</p></body></html>");
        Guid creditor = Guid.NewGuid(), registry = Guid.NewGuid(), claim = Guid.NewGuid();
        _db.Insert("Contact", ("contact_id", creditor), ("type_id", new Guid("00000003-0000-0000-0000-000000000000")),
            ("lastname", "ООО Кредит"), ("shortname", "ООО Кредит"), ("inn", "7701000001"), ("email", "creditor@example.test"));
        _db.Insert("CreditorRegistry", ("registry_id", registry), ("root_id", registry), ("manproc_id", manproc), ("contact_id", creditor), ("queue", (short)3));
        _db.Insert("CreditorClaim", ("claim_id", claim), ("root_id", claim), ("registry_id", registry), ("include", true));
        var task = Queue(author, TaskOperationType.SendingReportToCreditorsViaEmail, manproc, ReportStatus.CreditorSent);

        Assert.Equal(new[] { TaskCurrentStatusType.Executing, TaskCurrentStatusType.Error }, await RunConsole(author, task.Id));
        // The report was copied, converted and the letter made up; the rsem mail module (the vendor's
        // sending service) is not here, so the send fails and the temporary copy is removed.
        var details = BackgroundTasksDAO.GetById(task.Id).TaskDetailsLogJson;
        Assert.Contains("\"Отправка отчёта кредиторам\"", details);
        Assert.Equal("4", _db.Scalar("SELECT status FROM Report WHERE manproc_id = @p0", manproc));
        Assert.False(File.Exists(Path.Combine(Path.GetDirectoryName(reports), "_temp.doc")));
    }
}
