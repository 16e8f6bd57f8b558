/*
 * Builds background-task records for report generation and turns them into tab items with a
 * readable description. BuildReportOperation turns a mass action's reports into a
 * GenerationReportAU keyed by procedure id. CreateReportTask or CreateTask then stores it as JSON
 * in a waiting BackgroundTasksInfo. For the report operation types, ToTabItem parses that JSON
 * back to describe the procedure count and the managers' short names. As an item set, it exposes
 * one TaskQueryBridge over the shared runner.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using Addresses;
using App.Bridge;
using App.Resources;
using Newtonsoft.Json;
using OBVEVO.Domain.BackgroundTasks;
using OBVEVO.Domain.BackgroundTasks.Operation;
using OBVEVO.Domain.BackgroundTasks.Tabs;
using OBVEVO.Domain.MassReport;

namespace App.Browser
{
  public class ReportTask : IItemSet
  {
    private IEnumerable<IMainView> items;
    public readonly Guid AuthorId;
    private readonly IBackgroundRunner runner;

    public IEnumerable<IMainView> Items
    {
      get { return this.items; }
      set { this.items = value; }
    }

    /// <summary>
    /// Returns the author id passed to the constructor; there is no separate key.
    /// </summary>
    public Guid Id
    {
      get { return this.AuthorId; }
    }

    public ReportTask(Guid authorId, IBackgroundRunner runner)
    {
      this.AuthorId = authorId;
      this.runner = runner;
    }

    public IEnumerable<IMainView> LoadItems()
    {
      List<IMainView> objectList = new List<IMainView>();
      objectList.Clear();
      // Each call creates a new bridge around the same runner, and the list holds that one
      // element.
      objectList.Add(new TaskQueryBridge(this.runner));
      return objectList;
    }

    public static BackgroundTasksInfo CreateReportTask(
      Guid authorId,
      GenerationReportAU operation)
    {
      BackgroundTasksInfo BackgroundTasksInfo = new BackgroundTasksInfo()
      {
        Id = Guid.NewGuid(),
        AuthorId = authorId,
        TaskDateStart = new DateTime?(DateTime.Now),
        TaskCurrentStatus = TaskCurrentStatusType.Waiting,
        TaskOperationType = TaskOperationType.GenerationReportAU,
        TaskOperationJson = JsonConvert.SerializeObject(operation),
        TaskPlannedCompletionTime = operation.ManagerProcedures.Count * 5
      };
      // The last-update time starts equal to the start time.
      BackgroundTasksInfo.TaskDateLastUpdate = BackgroundTasksInfo.TaskDateStart;
      return BackgroundTasksInfo;
    }

    /// <summary>
    /// Same as CreateReportTask, except that the caller chooses the operation type stored on the
    /// task.
    /// </summary>
    public static BackgroundTasksInfo CreateTask(
      Guid authorId,
      TaskOperationType operationType,
      GenerationReportAU operation)
    {
      BackgroundTasksInfo BackgroundTasksInfo = new BackgroundTasksInfo()
      {
        Id = Guid.NewGuid(),
        AuthorId = authorId,
        TaskDateStart = new DateTime?(DateTime.Now),
        TaskCurrentStatus = TaskCurrentStatusType.Waiting,
        TaskOperationType = operationType,
        TaskOperationJson = JsonConvert.SerializeObject(operation),
        TaskPlannedCompletionTime = operation.ManagerProcedures.Count * 5
      };
      BackgroundTasksInfo.TaskDateLastUpdate = BackgroundTasksInfo.TaskDateStart;
      return BackgroundTasksInfo;
    }

    public static GenerationReportAU BuildReportOperation(
      MassReportAction action,
      ReportStatus status = ReportStatus.Stored)
    {
      // Manager ids are deduplicated, so the repository is asked for the managers in a single
      // call. A report whose manager is not returned passes null to CreateProcedureInfo.
      List<ManagerInfo> managers = ReportTask.GetManagers(action.ReportList.Select<Report, Guid>(report => report.ManagerId).Distinct<Guid>());
      // ToDictionary throws on a repeated ManProcId, so each report must name a different
      // procedure. The report date is the current time.
      return ReportTask.CreateGenerationReport(action.ReportList.ToDictionary<Report, Guid, ManagerProcedureInfo>(report => report.ManProcId, report => ReportTask.CreateProcedureInfo(report, managers.FirstOrDefault<ManagerInfo>(manager => manager.ManagerId == report.ManagerId))), DateTime.Now, status);
    }

    private static List<ManagerInfo> GetManagers(IEnumerable<Guid> managerIds)
    {
      return ManagerRepository.GetManagersByIds(managerIds);
    }

    private static ManagerProcedureInfo CreateProcedureInfo(Report report, ManagerInfo manager)
    {
      ManagerProcedureInfo ManagerProcedureInfo = new ManagerProcedureInfo()
      {
        ManProcId = report.ManProcId,
        GenerationReportStatus = GenerationReportStatusType.None
      };
      // Without a loaded manager, only the report's manager id is recorded.
      if (manager == null)
        ManagerProcedureInfo.Manager.ManagerId = report.ManagerId;
      else
        ManagerProcedureInfo.Manager = manager;
      return ManagerProcedureInfo;
    }

    public static GenerationReportAU CreateGenerationReport(
      Dictionary<Guid, ManagerProcedureInfo> procedures,
      DateTime reportDate,
      ReportStatus status)
    {
      return new GenerationReportAU()
      {
        ManagerProcedures = procedures,
        ReportDate = reportDate,
        AssignedReportStatus = status
      };
    }

    public static List<AllTasksInfo> ToTabItems(IEnumerable<BackgroundTasksInfo> tasks)
    {
      List<AllTasksInfo> AllTasksInfoList = new List<AllTasksInfo>();
      foreach (BackgroundTasksInfo bti in tasks)
        AllTasksInfoList.Add(ToTabItem(bti));
      return AllTasksInfoList;
    }

    public static AllTasksInfo ToTabItem(BackgroundTasksInfo task)
    {
      AllTasksInfo AllTasksInfo = new AllTasksInfo()
      {
        Id = task.Id,
        TaskOperationType = task.TaskOperationType,
        TaskDateStart = task.TaskDateStart,
        TaskDateFinish = task.TaskDateFinish,
        TaskPlannedCompletionTime = task.TaskPlannedCompletionTime,
        TaskOperationJson = task.TaskOperationJson,
        TaskCurrentStatus = task.TaskCurrentStatus
      };
      // Only the two report-generation types parse the JSON and get a description; for every other
      // type, TaskParamTextDisplay is left unset.
      switch (task.TaskOperationType)
      {
        case TaskOperationType.GenerationReport:
        case TaskOperationType.GenerationRegisterReport:
          GenerationReportAU generationReportAu = JsonConvert.DeserializeObject<GenerationReportAU>(task.TaskOperationJson);
          AllTasksInfo.TaskParamTextDisplay = ReportTask.DescribeProcedures(generationReportAu.ManagerProcedures);
          break;
      }
      return AllTasksInfo;
    }

    public static string DescribeProcedures(Dictionary<Guid, ManagerProcedureInfo> procedures)
    {
      return StringTable.aPB() + ReportTask.DescribeCount(procedures.Count) + StringTable.d() + ReportTask.DescribeManagers(procedures.Values.ToList<ManagerProcedureInfo>());
    }

    private static string DescribeManagers(List<ManagerProcedureInfo> procedures)
    {
      StringBuilder stringBuilder = new StringBuilder();
      List<Guid> guidList = new List<Guid>();
      foreach (ManagerProcedureInfo ManagerProcedureInfo in procedures)
      {
        // Each manager is listed once, at its first procedure, and managers without a short name
        // are left out. A string-table separator goes between names.
        if (!guidList.Contains(ManagerProcedureInfo.Manager.ManagerId) && !string.IsNullOrEmpty(ManagerProcedureInfo.Manager.ShortName))
        {
          if (stringBuilder.Length > 0)
            stringBuilder.Append(StringTable.LocalText487());
          stringBuilder.Append(ManagerProcedureInfo.Manager.ShortName);
          guidList.Add(ManagerProcedureInfo.Manager.ManagerId);
        }
      }
      return string.Format(StringTable.dtR(), stringBuilder);
    }

    private static string DescribeCount(int count)
    {
      // Chooses word forms from the count's last two digits and last digit: 11 to 19 take the same
      // form as 5, an ending of 1 takes another form, and endings of 2 to 4 take a third. For 21,
      // num1 is 21 and num2 is 1, so str1 and str2 take their forms for one. For 12, num1 is 12,
      // so str1 takes the 11 to 19 form and str2 its general form.
      int num1 = count % 100;
      int num2 = count % 10;
      string str1 = num1 >= 11 && num1 <= 19 ? StringTable.dtr() : (num2 == 1 ? StringTable.dts() : (num2 >= 2 && num2 <= 4 ? StringTable.dtS() : (num1 == 0 ? StringTable.dtS() : StringTable.dtr())));
      string str2 = num2 == 1 && num1 != 11 ? StringTable.dtt() : StringTable.dtT();
      return string.Format(StringTable.dtU(), count, str1, str2);
    }
  }
}
