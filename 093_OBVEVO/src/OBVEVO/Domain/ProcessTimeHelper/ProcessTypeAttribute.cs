/*
 * Attribute allowed only on fields, such as enum members. It gives each field a display name and a
 * parent ProcessType.
 */
using System;

namespace OBVEVO.Domain.ProcessTimeHelper
{
    [AttributeUsage(AttributeTargets.Field)]
    public class ProcessTypeAttribute : Attribute
    {
        private string viewName;
        public string ViewName
        {
            get { return this.viewName; }
            set { this.viewName = value; }
        }

        private ProcessType parentProcess;
        public ProcessType ParentProcess
        {
            get { return parentProcess; }	
            set { parentProcess = value; }	
        }

        public ProcessTypeAttribute(string recordName)
        {
            ViewName = recordName;
            // The one-argument form always reports ProcessType.None as the parent.
            ParentProcess = ProcessType.None;
        }

        public ProcessTypeAttribute(string recordName, ProcessType parentProcess)
        {
            this.ViewName = recordName;
            this.ParentProcess = parentProcess;
        }
    }
}
