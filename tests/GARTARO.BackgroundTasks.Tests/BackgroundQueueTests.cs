using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using GARTARO.BackgroundTasks.Controllers;
using GARTARO.BackgroundTasks.DAO;
using GARTARO.BackgroundTasks.ManagerReportAU;
using OBVEVO.Domain.BackgroundTasks;
using OBVEVO.Domain.BackgroundTasks.Operation;
using Xunit;

/// <summary>
/// The background-tasks queue: report generations enqueued as the mass-report form does, and
/// picked by the console's runner, over a database made from the schema.
/// </summary>
public class BackgroundQueueTests : IClassFixture<SchemaDatabase>
{
    readonly SchemaDatabase _db;

    public BackgroundQueueTests(SchemaDatabase db)
    {
        _db = db;
        _db.WriteSettings();
    }

    static BackgroundTasksInfo Enqueue(Guid author, int procedures, DateTime start)
    {
        var report = new GenerationReportAU
        {
            ManagerProcedures = Enumerable.Range(0, procedures).ToDictionary(i => Guid.NewGuid(), i => new ManagerProcedureInfo()),
            ReportDate = new DateTime(2024, 6, 30)
        };
        var info = BackgroundTasksController.NewInfoForGenerationReportAU(author, report);
        info.TaskDateStart = start;
        BackgroundTasksDAO.DoInsert(info);
        return info;
    }

    [Fact]
    public void Runner_takes_the_authors_running_task_first_then_waiting_ones_by_start_and_no_more_than_its_limit()
    {
        Guid author = Guid.NewGuid(), other = Guid.NewGuid();
        var oldest = Enqueue(author, 3, new DateTime(2024, 7, 1, 9, 0, 0));
        var running = Enqueue(author, 1, new DateTime(2024, 7, 1, 12, 0, 0));
        var newest = Enqueue(author, 2, new DateTime(2024, 7, 2, 9, 0, 0));
        var done = Enqueue(author, 1, new DateTime(2024, 6, 30, 9, 0, 0));
        Enqueue(other, 1, new DateTime(2024, 6, 1, 9, 0, 0));
        Assert.Equal(15, oldest.TaskPlannedCompletionTime);

        running.TaskCurrentStatus = TaskCurrentStatusType.Executing;
        BackgroundTasksDAO.UpdateTaskStatusAndUpdateDate(running);
        done.TaskCurrentStatus = TaskCurrentStatusType.Completed;
        done.TaskDateFinish = new DateTime(2024, 6, 30, 10, 0, 0);
        BackgroundTasksDAO.UpdateTaskStatusAndUpdateDate(done);

        Assert.Equal(new[] { running.Id, oldest.Id, newest.Id }, BackgroundTasksDAO.GetBackgroundTasksInfoForRun(5, author).Select(t => t.Id).ToArray());
        Assert.Equal(new[] { running.Id, oldest.Id }, BackgroundTasksDAO.GetBackgroundTasksInfoForRun(2, author).Select(t => t.Id).ToArray());

        // A restarted console puts the interrupted task back in the queue.
        BackgroundTasksDAO.SetWaitingOnAllRunningTasks();
        Assert.Equal(TaskCurrentStatusType.Waiting, BackgroundTasksDAO.GetById(running.Id).TaskCurrentStatus);
        Assert.Equal(oldest.Id, BackgroundTasksDAO.GetBackgroundTasksInfoForRun(5, author).First().Id);
    }

    [Fact]
    public void AU_report_page_is_rendered_by_the_template_script_from_the_report_data()
    {
        // A template script as the program's html folder holds it: an AMD module with a text dependency.
        var script = Path.Combine(Path.GetTempPath(), "managerReportAU_" + Guid.NewGuid().ToString("N") + ".js");
        File.WriteAllText(script, "define('txt!header', [], function() { return '<h1>Отчёт</h1>'; });" +
            "define(['txt!header', 'moment'], function(header, moment) { return { GetReportAuTemplateData: function(data) {" +
            " return header + '<p>' + data.debtor + ': ' + data.claims.length + '</p>'; } }; });");

        Assert.Equal("<h1>Отчёт</h1><p>ООО Сигма: 2</p>",
            ManagerReportAU.GetHtmlTemplate(script, "{\"debtor\":\"ООО Сигма\",\"claims\":[1,2]}"));
    }

    [Fact]
    public void The_all_tasks_tab_page_is_in_the_build_output()
    {
        Assert.True(File.Exists(new GARTARO.BackgroundTasks.Tabs.TabAllTasksExternal(null).TabHtmlURI.LocalPath));
    }
}
