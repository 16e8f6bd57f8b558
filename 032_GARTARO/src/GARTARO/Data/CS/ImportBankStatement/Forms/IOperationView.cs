using System;

namespace GARTARO.Data.CS.ImportBankStatement.Forms
{
    /// <summary>
    /// Contract for an operation screen, so the import workflow can initialise it and track whether
    /// its data is valid.
    /// </summary>
    public interface IOperationView
    {
        /// <summary>
        /// Первоначальное заполнение данных UI
        /// </summary>
        void InitView();

        /// <summary>
        /// Свойство проверки корректности данных на форме
        /// </summary>
        bool IsValid { get; set; }

        /// <summary>
        /// Событие изменения корректности данных на форме
        /// </summary>
        event EventHandler<EventArgs> ValidationChanged;
    }
}
