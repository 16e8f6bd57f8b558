/*
 * Exposes the all-tasks tab to the page: listing tasks, changing a task's status and opening a
 * task's execution log. Each public method runs its work on a background task and returns that
 * task's Id at once. Results, and exceptions such as a failed deserialization, reach the page
 * through the base class callbacks. Status changes are read and stored through BackgroundTasksDAO
 * and passed on through the bridge, which also stops and restarts the tasks worker.
 */
using GARTARO.BackgroundTasks.Controllers;
using GARTARO.BackgroundTasks.DAO;
using GARTARO.BackgroundTasks.Interfaces;
using GARTARO.BackgroundTasks.Tabs.Common;
using Newtonsoft.Json;
using OBVEVO.Domain.BackgroundTasks;
using OBVEVO.Domain.BackgroundTasks.Tabs;
using System;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace GARTARO.BackgroundTasks.Tabs
{
    [ComVisible(true)]
    public class TabAllTasksExternal : BaseTabExternal
    {
        #region fields && P

        private IBackgroundRunnerBridge _bridge;

        #endregion

        #region ITabInfo

        public override string WebFile { get; } = @"AllTasks\allTasks.index.html";
        public override string TabTitle { get; } = "Все задачи";
        public override string IFrameName { get; } = "alltasks-frame";

        #endregion

        #region .ctor

        public TabAllTasksExternal(
            IBackgroundRunnerBridge bridge)
        {
            _bridge = bridge;
        }

        #endregion

        #region private methods

        /// <summary>
        /// Returns null without any change when the requested status is None, the task is not
        /// found, or its current status is Completed, Error or Canceled; otherwise it returns the
        /// updated task converted for the tab.
        /// </summary>
        private AllTasksInfo UpdateTasksStatusById(
            Guid id,
            TaskCurrentStatusType establishedStatus)
        {
            if (establishedStatus == TaskCurrentStatusType.None)
            {
                return null;
            }

            var backgroudTasksInfo = BackgroundTasksDAO.GetById(id);
            if (backgroudTasksInfo == null)
            {
                return null;
            }

            if (backgroudTasksInfo.TaskCurrentStatus == TaskCurrentStatusType.Completed
                || backgroudTasksInfo.TaskCurrentStatus == TaskCurrentStatusType.Error
                || backgroudTasksInfo.TaskCurrentStatus == TaskCurrentStatusType.Canceled)
            {
                return null;
            }

            if (establishedStatus == TaskCurrentStatusType.Executing)
            {
                // Before this task becomes Executing, SetWaitingOnAllRunningTasks is called on the
                // stored tasks.
                BackgroundTasksDAO.SetWaitingOnAllRunningTasks();
            }

            backgroudTasksInfo.TaskCurrentStatus = establishedStatus;
            backgroudTasksInfo.TaskDateLastUpdate = DateTime.Now;
            // The log entry includes the status text, which is empty when the requested status is
            // Completed or Error.
            backgroudTasksInfo.AddTaskDetail("Обновление статуса задачи: " + GetStatusText(establishedStatus));

            _bridge.UpdateInfo(backgroudTasksInfo);

            return BackgroundTasksController.Convert(backgroudTasksInfo);
        }

        private static string GetStatusText(TaskCurrentStatusType establishedStatus)
        {
            switch (establishedStatus)
            {
                case TaskCurrentStatusType.None:
                    return string.Empty;
                case TaskCurrentStatusType.Waiting:
                    return "Ожидает";
                case TaskCurrentStatusType.Executing:
                    return "Выполняется";
                case TaskCurrentStatusType.Completed:
                    return string.Empty;
                case TaskCurrentStatusType.Pause:
                    return "Пауза";
                case TaskCurrentStatusType.Error:
                    return string.Empty;
                case TaskCurrentStatusType.Canceled:
                    return "Отмена";
                default:
                    return string.Empty;
            }
        }

        #endregion

        #region public methods

        public string GetData(string dataJson)
        {
            return TaskRunWithCallback(() =>
            {
                var jObjectInfo = JsonConvert.DeserializeObject<QueryInfo<AllTasksInfo, AllTasksFilterModel>>(dataJson);

                // The total count and the page of items are queried with the same query object and
                // the controller's AuthorId.
                jObjectInfo.ItemsTotalCount = BackgroundTasksDAO.GetGetBackgroundTasksCount(jObjectInfo, _controller.AuthorId);
                var backgroundTasksInfos = BackgroundTasksDAO.GetBackgroundTasksInfo(jObjectInfo, _controller.AuthorId);

                jObjectInfo.TabItems = BackgroundTasksController.Convert(backgroundTasksInfos);

                return GetJson(jObjectInfo);
            });
        }

        public string ChangeTaskStatus(string strId, string strEstablishedStatus)
        {
            return TaskRunWithCallback(() =>
            {
                // The status accepts names or numeric strings and is matched case-sensitively, so
                // "Pause" and "4" both parse. Invalid input returns null, which is reported as
                // success with a null result, and the worker is not touched.
                if (!Guid.TryParse(strId, out var id) || !Enum.TryParse(strEstablishedStatus, out TaskCurrentStatusType establishedStatus))
                {
                    return null;
                }

                // For every status except Waiting, the worker is stopped before the update and
                // restarted after it, also when the update fails, so the status is written while
                // the worker is not running.
                if (establishedStatus != TaskCurrentStatusType.Waiting)
                {
                    _bridge.StopTasksWorker();
                }

                AllTasksInfo info;
                try
                {
                    info = UpdateTasksStatusById(id, establishedStatus);
                }
                finally
                {
                    if (establishedStatus != TaskCurrentStatusType.Waiting)
                    {
                        _bridge.RunTasksWorker();
                    }
                }

                // A null info, from any rejected update, becomes an empty string.
                return GetJson(info);
            });
        }

        public string OpenExecutionLog(string strId)
        {
            return TaskRunWithCallback(() =>
            {
                if (!Guid.TryParse(strId, out var id))
                {
                    // A bad or unknown id ends the task quietly, and the page gets an empty
                    // success result.
                    return;
                }

                var info = BackgroundTasksDAO.GetById(id);
                if (info == null)
                {
                    return;
                }

                // The lambda runs on a thread-pool thread, so opening the form is marshalled to
                // the UI thread of the form given in OnTabInit.
                Form.Invoke((Action)(() =>
                    {
                        TaskExecutionLogController.OpenFormTaskExecutionLog(info, Form);
                    }));
            });
        }

        #endregion
    }
}
