/*
 * Exception that keeps the ControlPersonTaskData it was raised for, so a handler can read the
 * task's status and error text.
 */
using System;

namespace Interop.Mimelio.Subsidiary.Model
{
    public class ControlPersonTaskDataException : Exception
    {
        private ControlPersonTaskData _taskData;
        public ControlPersonTaskData TaskData
        {
            get
            {
                return _taskData;
            }
            // The setter is private, so the task data is fixed when the exception is built.
            private set
            {
                _taskData = value;
            }
        }

        public ControlPersonTaskDataException(ControlPersonTaskData taskData, string message)
            : base(message)
        {
            this.TaskData = taskData;
        }

        public ControlPersonTaskDataException(ControlPersonTaskData taskData, string message, Exception innerException)
            : base(message, innerException)
        {
            this.TaskData = taskData;
        }
    }
}
