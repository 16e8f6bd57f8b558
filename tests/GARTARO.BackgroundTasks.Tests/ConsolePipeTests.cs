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
using Xunit;

/// <summary>
/// The background-tasks console started as its own process and driven over its named pipe the way
/// the program's client does: one JSON line per message.
/// </summary>
public class ConsolePipeTests : IClassFixture<GartaroDatabase>
{
    readonly GartaroDatabase _db;

    public ConsolePipeTests(GartaroDatabase db)
    {
        _db = db;
    }

    static void Send(StreamWriter writer, BackgroundTasksPipeEventType eventType, object payload) =>
        writer.WriteLine(JsonConvert.SerializeObject(new BackgroundTasksPipeMessage { EventType = eventType, JsonPayload = JsonConvert.SerializeObject(payload) }));

    [Fact]
    public async Task Console_runs_the_authors_queued_task_and_reports_each_status_over_the_pipe_until_shut_down()
    {
        var author = Guid.NewGuid();
        var report = new GenerationReportAU
        {
            ManagerProcedures = new Dictionary<Guid, ManagerProcedureInfo> { { Guid.NewGuid(), new ManagerProcedureInfo() } },
            ReportDate = new DateTime(2024, 6, 30)
        };
        var task = BackgroundTasksController.NewInfoForGenerationReportAU(author, report);
        BackgroundTasksDAO.DoInsert(task);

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
                    if (message.EventType == BackgroundTasksPipeEventType.UpdateViewForNewData && info.Id == task.Id)
                        statuses.Add(info.TaskCurrentStatus);
                }

                // The procedure is not in the database, so no report is made and the task ends in error.
                Assert.Equal(new[] { TaskCurrentStatusType.Executing, TaskCurrentStatusType.Error }, statuses.Distinct().ToArray());
                Assert.Equal(TaskCurrentStatusType.Error, BackgroundTasksDAO.GetById(task.Id).TaskCurrentStatus);

                Send(writer, BackgroundTasksPipeEventType.Shutdown, null);
                Assert.True(console.WaitForExit(15000), "the console did not exit on Shutdown");
            }
        }
        finally
        {
            if (!console.HasExited)
                console.Kill();
        }
    }
}
