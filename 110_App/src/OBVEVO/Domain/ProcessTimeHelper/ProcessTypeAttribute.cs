using System;

namespace OBVEVO.Domain.ProcessTimeHelper
{
    /// <summary>
    /// Атрибут, который выраждает запись типа сущности в человекопонятный текст
    /// Атрибут следует использовать в перечислимом типе ProcessType для конкретных сущностей,
    /// чтобы отображать их удобно и в том числе иметь возможность определить родительский процесс
    /// </summary>
    [AttributeUsage(AttributeTargets.Field)]
    public class ProcessTypeAttribute : Attribute
    {
        /// <summary>
        /// Название сущности для отображения
        /// </summary>
        public string ViewName { get; set; }

        /// <summary>
        /// Тип родительского процесса
        /// </summary>
        public ProcessType ParentProcess { get; set; }

        /// <summary>
        /// ParentProcess defaults to None when no parent is given.
        /// </summary>
        public ProcessTypeAttribute(string recordName)
        {
            ViewName = recordName;
            ParentProcess = ProcessType.None;
        }

        /// <summary>
        /// Use this overload when the entity belongs to a parent process.
        /// </summary>
        public ProcessTypeAttribute(string recordName, ProcessType parentProcess)
        {
            ViewName = recordName;
            ParentProcess = parentProcess;
        }
    }
}
