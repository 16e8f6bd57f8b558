/*
 * Builds and converts background task records for mass report generation and supplies the task
 * list tab. ConvertTo turns a mass report action into a GenerationReportAU, looking up manager
 * data once for all distinct managers. The NewInfo methods serialize that model to JSON inside a
 * new waiting task record. Convert goes the other way: it turns stored task records into list rows
 * and, for report generation tasks, deserializes the JSON to build a Russian summary of the
 * procedure count and manager short names.
 */
using Newtonsoft.Json;
using OBVEVO.Domain.BackgroundTasks;
using OBVEVO.Domain.BackgroundTasks.Operation;
using OBVEVO.Domain.MassReport;
using GARTARO.BackgroundTasks.DAO;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using GARTARO.BackgroundTasks.Interfaces;
using GARTARO.BackgroundTasks.Tabs;
using OBVEVO.Domain.BackgroundTasks.Tabs;

namespace GARTARO.BackgroundTasks.Controllers
{
    public class BackgroundTasksController : IBackgroudTasksController
    {
        public Guid AuthorId => _authorId;

        private IEnumerable<ITabInfo> _tabs;
        public IEnumerable<ITabInfo> Tabs { get => _tabs; set => _tabs = value; }

        public readonly Guid _authorId;

        private readonly IBackgroundRunnerBridge _bridge;

        public BackgroundTasksController(Guid authorId, IBackgroundRunnerBridge bridge)
        {
            _authorId = authorId;
            _bridge = bridge;
        }

        /// <summary>
        /// Returns a new list holding one all-tasks tab that shares this controller's bridge; it
        /// does not assign the Tabs property, so Tabs keeps whatever callers set.
        /// </summary>
        public IEnumerable<ITabInfo> GetTabs()
        {
            var result = new List<ITabInfo>();
            result.Clear();

            result.Add(new TabAllTasksExternal(_bridge));

            return result;
        }

        /// <summary>
        /// Creates a waiting task record with a planned completion time of five per manager
        /// procedure, so 3 procedures give 15. The last update date is copied from the start date
        /// so both hold the same timestamp.
        /// </summary>
        public static BackgroundTasksInfo NewInfoForGenerationReportAU(Guid authorId, GenerationReportAU generationReportAU)
        {
            var result = new BackgroundTasksInfo()
            {
                Id = Guid.NewGuid(),
                AuthorId = authorId,
                TaskDateStart = DateTime.Now,
                TaskCurrentStatus = TaskCurrentStatusType.Waiting,
                TaskOperationType = TaskOperationType.GenerationReportAU,
                TaskOperationJson = JsonConvert.SerializeObject(generationReportAU),
                TaskPlannedCompletionTime = generationReportAU.ManagerProcedures.Count * 5
            };
            result.TaskDateLastUpdate = result.TaskDateStart;

            return result;
        }

        /// <summary>
        /// Builds the same record as NewInfoForGenerationReportAU, except that the operation type
        /// comes from the caller, so a task can be tagged GenerationReportAUV2 while storing the
        /// same JSON shape.
        /// </summary>
        public static BackgroundTasksInfo NewInfo(Guid authorId, TaskOperationType taskOperationType, GenerationReportAU generationReportAU)
        {
            var result = new BackgroundTasksInfo()
            {
                Id = Guid.NewGuid(),
                AuthorId = authorId,
                TaskDateStart = DateTime.Now,
                TaskCurrentStatus = TaskCurrentStatusType.Waiting,
                TaskOperationType = taskOperationType,
                TaskOperationJson = JsonConvert.SerializeObject(generationReportAU),
                TaskPlannedCompletionTime = generationReportAU.ManagerProcedures.Count * 5
            };
            result.TaskDateLastUpdate = result.TaskDateStart;

            return result;
        }

        public static GenerationReportAU ConvertTo(MassReportAction data,
            ReportStatus assignedReportStatus = ReportStatus.None)
        {
            // Loads manager info once for the distinct manager ids rather than per report; a
            // report whose manager is not found gets null from FirstOrDefault below.
            var managerInfos = GetManagerInfoById(data.ReportList.Select(x => x.ManagerId).Distinct());

            // The dictionary is keyed by ManProcId, so two reports with the same procedure id make
            // ToDictionary throw.
            return GetGenerationReportAUModel(
                data.ReportList.ToDictionary(x => x.ManProcId, x => GetNewManagerProcedureInfo(x,
                managerInfos.FirstOrDefault(mInfo => mInfo.ManagerId == x.ManagerId))),
                DateTime.Now,
                assignedReportStatus);
        }

        private static List<ManagerInfo> GetManagerInfoById(IEnumerable<Guid> managerIds)
        {
            return ManagerDAO.GetManagerInfos(managerIds);
        }

        private static ManagerProcedureInfo GetNewManagerProcedureInfo(Report report,
            ManagerInfo managerInfo)
        {
            var result = new ManagerProcedureInfo()
            {
                ManProcId = report.ManProcId,
                GenerationReportStatus = GenerationReportStatusType.None
            };

            // Without a found manager, only the report's manager id is set on the existing Manager
            // object; a manager with an empty short name is later left out of the summary text.
            if (managerInfo == null)
            {
                result.Manager.ManagerId = report.ManagerId;
            }
            else
            {
                result.Manager = managerInfo;
            }
            return result;
        }

        public static GenerationReportAU GetGenerationReportAUModel(Dictionary<Guid, ManagerProcedureInfo> managerProcedures,
            DateTime reportDate,
            ReportStatus assignedReportStatus)
        {
            return new GenerationReportAU
            {
                ManagerProcedures = managerProcedures,
                ReportDate = reportDate,
                AssignedReportStatus = assignedReportStatus
            };
        }

        public static List<AllTasksInfo> Convert(IEnumerable<BackgroundTasksInfo> backgroundTasksInfos)
        {
            var result = new List<AllTasksInfo>();
            foreach (var backgroundTasksInfo in backgroundTasksInfos)
            {
                result.Add(Convert(backgroundTasksInfo));
            }
            return result;
        }

        public static AllTasksInfo Convert(BackgroundTasksInfo backgroundTasksInfo)
        {
            var result = new AllTasksInfo()
            {
                Id = backgroundTasksInfo.Id,
                TaskOperationType = backgroundTasksInfo.TaskOperationType,
                TaskDateStart = backgroundTasksInfo.TaskDateStart,
                TaskDateFinish = backgroundTasksInfo.TaskDateFinish,
                TaskPlannedCompletionTime = backgroundTasksInfo.TaskPlannedCompletionTime,
                TaskOperationJson = backgroundTasksInfo.TaskOperationJson,
                TaskCurrentStatus = backgroundTasksInfo.TaskCurrentStatus
            };

            // Only the two report generation types get summary text, and both are parsed as
            // GenerationReportAU; other types leave TaskParamTextDisplay unset.
            switch (backgroundTasksInfo.TaskOperationType)
            {
                case TaskOperationType.GenerationReportAU:
                case TaskOperationType.GenerationReportAUV2:
                    var generationReportAU = JsonConvert.DeserializeObject<GenerationReportAU>(backgroundTasksInfo.TaskOperationJson);

                    result.TaskParamTextDisplay = GetTaskParamTextDisplay(generationReportAU.ManagerProcedures);
                    break;
                default:
                    break;
            }
            return result;
        }

        /// <summary>
        /// Joins the procedure phrase and the manager list, e.g. 2 procedures of one manager X give
        /// "по 2-м процедурам (АУ X)".
        /// </summary>
        public static string GetTaskParamTextDisplay(Dictionary<Guid, ManagerProcedureInfo> managerProcedures)
        {
            return ("по " + GetProcedureString(managerProcedures.Count) + " " + GetManagerString(managerProcedures.Values.ToList()));
        }

        private static string GetManagerString(List<ManagerProcedureInfo> manProcInfos)
        {
            var _strSB = new System.Text.StringBuilder();
            var _managedId = new List<Guid>();

            foreach (var manProcInfo in manProcInfos)
            {
                // Each manager id is listed once and managers with an empty short name are
                // skipped; if none qualify the result is "(АУ )".
                if (!_managedId.Contains(manProcInfo.Manager.ManagerId) && !string.IsNullOrEmpty(manProcInfo.Manager.ShortName))
                {
                    if (_strSB.Length > 0)
                    {
                        _strSB.Append(", ");
                    }
                    _strSB.Append(manProcInfo.Manager.ShortName);
                    _managedId.Add(manProcInfo.Manager.ManagerId);
                }
            }

            return $"(АУ {_strSB})";
        }

        private static string GetProcedureString(int n)
        {
            // Picks a Russian ordinal suffix from the last two digits: 11–19 take "-ти"; otherwise
            // a last digit of 1 takes "-й"; 2–4, or a count ending in 00 such as 0 or 100, take
            // "-м"; the rest take "-ти".
            int num = n % 100;
            int num2 = n % 10;
            string arg = (num >= 11 && num <= 19) ? "-ти" : ((num2 == 1) ? "-й" : ((num2 >= 2 && num2 <= 4) ? "-м" : ((num == 0) ? "-м" : "-ти")));
            // The singular noun is used only when the last digit is 1 and the last two digits are
            // not 11, so 21 gives "21-й процедуре" and 111 gives "111-ти процедурам".
            string arg2 = (num2 == 1 && num != 11) ? "процедуре" : "процедурам";
            return $"{n}{arg} {arg2}";
        }

    }
}
