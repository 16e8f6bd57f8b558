/*
 * Opens the execution log of one background task as a modal dialog over the given owner and
 * disposes the form once the dialog closes.
 */
using System.Windows.Forms;
using GARTARO.BackgroundTasks.Forms;
using OBVEVO.Domain.BackgroundTasks;

namespace GARTARO.BackgroundTasks.Controllers
{
    public class TaskExecutionLogController
    {
        public static void OpenFormTaskExecutionLog(BackgroundTasksInfo backgorundInfo, IWin32Window owner = null)
        {
            using (var form = new FormTaskExecutionLog(backgorundInfo))
            {
                form.ShowDialog(owner);
            }
        }
    }
}
