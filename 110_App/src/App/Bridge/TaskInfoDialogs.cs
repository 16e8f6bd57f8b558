/*
 * Shows a task's log in a modal form and disposes of the form once it closes.
 */
using System.Windows.Forms;
using OBVEVO.Domain.BackgroundTasks;

namespace App.Bridge
{
  public class TaskInfoDialogs
  {
    public static void ShowTaskInfo(BackgroundTasksInfo task, IWin32Window owner = null)
    {
      using (TaskLogForm form = new TaskLogForm(task))
      {
        form.ShowDialog(owner);
      }
    }
  }
}
