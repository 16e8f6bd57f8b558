/*
 * Polls a control-person task until it leaves the pending states or the attempts run out, then
 * returns it if complete and throws otherwise. WaitForTask calls client.GetTaskById in a loop and
 * uses IsTaskPending to decide whether to ask again. It blocks the calling thread between calls.
 */
using System;
using System.Threading;
using App.Resources;

namespace App.Calendar2
{
    public class ControlPersonTaskPoller
    {
        public Interop.Mimelio.Subsidiary.Model.ControlPersonTaskData WaitForTask(ControlPersonTaskClient client, uint taskId, int attempts = 3)
        {
            // The loop blocks with Thread.Sleep, and calls from an STA thread are refused with
            // NotSupportedException before any request is made.
            if (Thread.CurrentThread.GetApartmentState() == ApartmentState.STA)
            {
                throw new NotSupportedException(StringTable.StaThreadNotSupportedMessage());
            }

            // Zero or negative counts fall back to 3.
            if (attempts <= 0)
            {
                attempts = 3;
            }

            int maxAttempts = attempts;
            Interop.Mimelio.Subsidiary.Model.ControlPersonTaskData taskData = null;
            TimeSpan delay = TimeSpan.FromSeconds(10);

            // There is no sleep before the first call. With 3 attempts the sequence is call, 10 s
            // wait, call, 10 s wait, call: at most 3 calls and 20 seconds of sleep. A non-pending
            // status ends the loop early.
            do
            {
                if (attempts < maxAttempts)
                {
                    Thread.Sleep(delay);
                }

                taskData = client.GetTaskById(taskId);

                attempts--;
            }
            while ((attempts > 0) && this.IsTaskPending(taskData));

            if (taskData.StatusId == Interop.Mimelio.Subsidiary.Model.ControlPersonTaskStatuses.Complete)
            {
                return taskData;
            }

            // A task still pending after the last attempt falls to the default case, as does any
            // status not listed.
            switch (taskData.StatusId)
            {
                case Interop.Mimelio.Subsidiary.Model.ControlPersonTaskStatuses.Error:
                    throw new Exception(string.Format(StringTable.TaskErrorMessage(), taskData.Id, taskData.Error));
                case Interop.Mimelio.Subsidiary.Model.ControlPersonTaskStatuses.Delete:
                    throw new Exception(string.Format(StringTable.TaskDeletedMessage(), taskData.Id));
                default:
                    throw new Exception(string.Format(StringTable.TaskNotFinishedMessage(), taskData.Id));
            }
        }

        /// <summary>
        /// None, Wait and Work count as pending; any other status stops the polling.
        /// </summary>
        public bool IsTaskPending(Interop.Mimelio.Subsidiary.Model.ControlPersonTaskData taskData)
        {
            return (taskData.StatusId == Interop.Mimelio.Subsidiary.Model.ControlPersonTaskStatuses.None)
                || (taskData.StatusId == Interop.Mimelio.Subsidiary.Model.ControlPersonTaskStatuses.Wait)
                || (taskData.StatusId == Interop.Mimelio.Subsidiary.Model.ControlPersonTaskStatuses.Work);
        }
    }
}
