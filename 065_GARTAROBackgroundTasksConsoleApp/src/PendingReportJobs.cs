// Interim stand-in, not the program's code: 099's BackgroundRunnerController (with MassReportController,
// CreditorSentController and GenerationReportAuPhysicalController, which it reaches) stays out of the build: it names
// OBVEVO.Domain.MassReport.ReportStatus members whose stored numbers stand in no file, AMAFileStorage.MassReport and
// SentReports, and file-store calls with other argument types. This class holds the members BackgroundRunner calls;
// each job ends in the runner's own "not yet implemented" path. Delete it once those four files build.
using System;
using System.Threading;
using OBVEVO.Domain.BackgroundTasks;

namespace GARTARO.BackgroundTasks.ConsoleApp.Core.Controllers
{
    public class BackgroundRunnerController
    {
        public Action<BackgroundTasksPipeEventType, object> SendJsonEvent;

        public void DoGenerationReportAU(BackgroundTasksInfo backgroundTasksInfo, CancellationToken ct) =>
            throw new NotImplementedException("The AU report generation (099's BackgroundRunnerController) is not in the build: see the README.");

        public void DoSendingReportToCreditorsViaEmail(BackgroundTasksInfo backgroundTasksInfo, CancellationToken ct) =>
            throw new NotImplementedException("The e-mail to creditors (099's BackgroundRunnerController) is not in the build: see the README.");
    }
}
