using System;

namespace Interop.Mimelio.Subsidiary.Model
{
    /// <summary>
    /// Представляет исключение, которое было получено при выполнении задачи по сбору данных о КДЛ.
    /// </summary>
    public class ControlPersonTaskDataException : Exception
    {
        /// <summary>
        /// Инициализирует новый экземпляр класса ControlPersonTaskDataException.
        /// </summary>
        /// <param name="taskData">Данные о задаче запроса сбора данных.</param>
        /// <param name="message">Сообщение об исключении.</param>
        public ControlPersonTaskDataException(ControlPersonTaskData taskData, string message)
            : this(taskData, message, null)
        {
        }

        /// <summary>
        /// Инициализирует новый экземпляр класса ControlPersonTaskDataException.
        /// </summary>
        /// <param name="taskData">Данные о задаче запроса сбора данных.</param>
        /// <param name="message">Сообщение об исключении.</param>
        /// <param name="innerException">Внутреннее исключение.</param>
        public ControlPersonTaskDataException(ControlPersonTaskData taskData, string message, Exception innerException)
            : base(message, innerException)
        {
            // TaskData may be null; callers should not assume it is present.
            this.TaskData = taskData;
        }

        /// <summary>
        /// Получает данные о задаче запроса сбора данных.
        /// </summary>
        public ControlPersonTaskData TaskData { get; }
    }
}
