/*
 * Estimates progress and remaining time for the stage that adds expenses, by matching the stage's
 * log messages. A message with the adding-expenses text carries the current procedure number
 * before a ")". That number becomes procNum and the shared stage timer starts. A message
 * containing any end or error text stops the timer. It then recomputes remaining time from the
 * average ticks per procedure and the procedures left, and recomputes the percentage.
 */
using System.Linq;

namespace OBVEVO.CaseBook.DataTransferForm.Stages
{
    /// <summary>
    /// Этап обработки данных, состоящий в добавлении расходов по объявлениям ЕФРСБ.
    /// </summary>
    internal class ExpensesFromArbitrationMessagesStage : BaseStage, IProgressEstimate
    {
        #region Fields

        private const string noDebtorFundsGroup = "Поскольку учётная группа \"Средства должника\" отсутствует";
        private const string noDebtorAccounts = "Поскольку не зарегистрирован ни один счет должника";
        private const string noMainDebtorAccount = "Поскольку ни один из счетов должника не назначен основным";
        private const string noManagerOwnFundsGroup = "Поскольку учётная группа \"Собственные средства АУ\" отсутствует";
        private const string preparingExpensesError = "Произошла ошибка во время подготовки к добавлению расходов по объявлениям ЕФРСБ";
        private const string addingExpensesError = "Произошла ошибка во время добавления расходов по объявлениям ЕФРСБ";
        private const string addingExpensesDone = "Закончили добавление расходов по объявлениям ЕФРСБ";
        private const string addingExpenses = "Добавляем расходы по объявлениям ЕФРСБ";

        /// <summary>
        /// Seed sample in Stopwatch ticks, which serves as the average until real runs are
        /// recorded.
        /// </summary>
        private long defaultTime = 10000000;

        #endregion

        #region Properties

        /// <summary>
        /// Прогресс (процент от 0 до 100) выполнения стадии обработки.
        /// </summary>
        public int Progress
        {
            get
            {
                return _progress;
            }

            protected set
            {
                _progress = value;
            }
        }

        /// <summary>
        /// Свойство, отображающее оставшееся время на выполнение текущего этапа.
        /// </summary>
        public long RemainTime
        {
            get
            {
                return remainTime;
            }

            protected set
            {
                remainTime = value;
            }
        }

        #endregion

        /// <summary>
        /// Базовый конструктор.
        /// </summary>
        /// <param name="proceduresNum">Количество обрабатываемых процедур.</param>
        public ExpensesFromArbitrationMessagesStage(int proceduresNum)
        {
            procCount = proceduresNum;
            baseMessages = new string[] { addingExpensesDone, addingExpensesError, noDebtorAccounts, noDebtorFundsGroup, noMainDebtorAccount, noManagerOwnFundsGroup, preparingExpensesError };
            // Nothing is computed here, so Progress and RemainTime read 0 until the first end or
            // error message; procNum starts at 1 from BaseStage.
            stageTimer = new DataTransferStageTimer(defaultTime);
        }

        /// <summary>
        /// Обработчик сообщений о ходе выполнения этапа обработки.
        /// </summary>
        /// <param name="message">
        /// Сообщение, описывающее процесс, переданные в containerCallback-функцию.
        /// </param>
        public void EstimateProgress(string message)
        {
            if (message.Contains(addingExpenses))
            {
                // Takes the text before the first ")" as the number, e.g. a message starting "3)"
                // gives "3"; a non-numeric prefix makes TryParse store 0.
                var value = message.Substring(0, message.IndexOf(")"));
                int.TryParse(value, out procNum);
                UpdateStageTimer();
            }
            else if (baseMessages.Any(s => message.Contains(s)))
            {
                // With procCount 10, procNum 3 and an average of 10000000 ticks, remaining time
                // becomes 10000000 × (10 − 3 + 1) = 80000000, and UpdateTime then sets progress to
                // 30.
                SetBaseProgressToSyncedProgress();
                UpdateTime();
            }
        }
    }
}
