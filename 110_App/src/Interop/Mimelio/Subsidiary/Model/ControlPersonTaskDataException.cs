/*
 * An exception that carries the task status record it concerns, so a handler can read the status
 * and error fields. TaskData is set only by the constructors, with or without an inner exception.
 */
using System;

namespace Interop.Mimelio.Subsidiary.Model
{
    public class ControlPersonTaskDataException : Exception
    {
        public ControlPersonTaskData TaskData { get; private set; }

        public ControlPersonTaskDataException(ControlPersonTaskData taskData, string message) : base(message)
        {
            this.TaskData = taskData;
        }

        public ControlPersonTaskDataException(ControlPersonTaskData taskData, string message, Exception innerException) : base(message, innerException)
        {
            this.TaskData = taskData;
        }
    }
}
