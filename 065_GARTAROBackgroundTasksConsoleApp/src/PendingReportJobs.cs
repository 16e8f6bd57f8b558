// Interim stand-in, not the program's code: 099's BackgroundRunnerController (with MassReportController,
// CreditorSentController and GenerationReportAuPhysicalController, which it reaches) needs 117's ManagerReportData
// (left out of 117's build) and VB 100 OBVEVO.Reports' ReportBO, which do not build yet, so those four files stay out of
// the build. This class holds the members BackgroundRunner calls; each job ends in the runner's own
// "not yet implemented" path. Delete this file and the csproj's Compile Remove lines once 117 and 100 are referenced.
using System;
using System.Threading;
using OBVEVO.Domain.BackgroundTasks;

namespace GARTARO.BackgroundTasks.ConsoleApp.Core.Controllers
{
    public class BackgroundRunnerController
    {
        public Action<BackgroundTasksPipeEventType, object> SendJsonEvent;

        public void DoGenerationReportAU(BackgroundTasksInfo backgroundTasksInfo, CancellationToken ct) =>
            throw new NotImplementedException("The AU report generation needs 117 GARTARO.ReportPreviewPersonal and 100 OBVEVO.Reports, not built yet.");

        public void DoSendingReportToCreditorsViaEmail(BackgroundTasksInfo backgroundTasksInfo, CancellationToken ct) =>
            throw new NotImplementedException("The e-mail to creditors needs 117 GARTARO.ReportPreviewPersonal and 100 OBVEVO.Reports, not built yet.");
    }
}
