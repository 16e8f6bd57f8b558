/*
 * Holds two stage trackers built on ProgressTaskBase that both read progress from log lines. In
 * each tracker, a line containing a start marker supplies the current count as a leading number
 * and starts timing. A line containing any listed marker stops timing and recomputes the estimate
 * and percent. The two trackers differ in their marker sets and in whether the constructor
 * computes initial values.
 */
using App.CreditorDemands;
using App.Resources;
using System;
using System.Linq;

namespace DataTransferSync
{
    class DebtorAccountSetup : ProgressTaskBase, ICounter
    {
        private const string NoDebtorFundsGroupMessage = "Поскольку учётная группа \"Средства должника\" отсутствует";
        private const string NoDebtorAccountsMessage = "Поскольку не зарегистрирован ни один счет должника";

        private const string NoMainAccountMessage = "Поскольку ни один из счетов должника не назначен основным";
        private const string NoOwnFundsGroupMessage = "Поскольку учётная группа \"Собственные средства АУ\" отсутствует";

        private const string PrepareExpensesErrorMessage = "Произошла ошибка во время подготовки к добавлению расходов по объявлениям ЕФРСБ";
        private const string AddExpensesErrorMessage = "Произошла ошибка во время добавления расходов по объявлениям ЕФРСБ";
        private const string ExpensesAddedMessage = "Закончили добавление расходов по объявлениям ЕФРСБ";
        private const string AddingExpensesMessage = "Добавляем расходы по объявлениям ЕФРСБ";

        public int Count() { return percentDone; }
        public long LongCount() { return remainingTicks; }

        private long _totalMilliseconds = 10000000L;

        public DebtorAccountSetup(int TotalNumberOfSteps)
        {
            totalCount = TotalNumberOfSteps;
            // Any of these seven markers ends a timed step.
            messageKeys = new string[] { StringTable.cvt(), StringTable.LocalText371(), StringTable.cvU(), StringTable.cvu(), StringTable.cvV(), StringTable.cvv(), StringTable.LocalText369() };
            // No initial estimate or percent is computed, so Count and LongCount return 0 until
            // the first listed marker line arrives.
            throughput = new ThroughputMeter((long)_totalMilliseconds);
        }

        public void Increment(string step)
        {
            if (step.Contains(StringTable.cvW()))
            {
                //извлекаем количество добавленных расходов
                int.TryParse((step.Substring(0, step.IndexOf(StringTable.aB()))), out completedCount);
                StartMeasuring();
                return;
            }

            // Contains is used instead of equality, so a marker embedded anywhere in a longer log
            // line still counts.
            if (messageKeys.Any(x => step.Contains(x)))
            {
                UpdateRemainingEstimate();
                this.UpdatePercent();
            }
        }
    }//класс

    /// <summary>
    ///Отслеживает отправку данных на витрину для расчета сколько ещё времени ждать этого процесса
    /// </summary>
    class ShowcaseUpload : ProgressTaskBase, ICounter
    {
        private const string PreparingDataMessage = "Готовим данные";
        private const string DataSentMessage = "..данные успешно отправлены на витрину.";
        private const string DataMarkedActualMessage = "..успешно отметили на витрине что данные актуальны.";
        private const string SendErrorMessage = "Произошла ошибка при отправке данных на витрину по причине:";
        private const string PreparationErrorMessage = "при подготовке данных для отправки на витрину";

        private const long _totalMilliseconds = 10000000L;

        public int Count() { return percentDone; }
        protected void SetPercent(int value) { percentDone = value; }
        public long LongCount() { return remainingTicks; }
        protected void SetRemainingTicks(long value) { remainingTicks = value; }

        public ShowcaseUpload(int TotalNumberOfSteps)
        {
            // Any of these four markers closes a timed step.
            messageKeys = new string[] { StringTable.cvw(), StringTable.De(), StringTable.DE(), StringTable.cvX() };
            throughput = new ThroughputMeter((long)_totalMilliseconds);

            totalCount = TotalNumberOfSteps;
            // Resetting to 1 before the first update makes the initial estimate the seed ×
            // totalCount. It also makes the initial percent 100 / totalCount, for example 25 for
            // four steps.
            completedCount = 1;
            this.UpdatePercent();
            UpdateRemainingEstimate();
        }

        public void Increment(string step)
        {
            if (step.Contains(StringTable.cvx()))
            {
                //извлекаем количество уведомлений
                int.TryParse((step.Substring(0, step.IndexOf(StringTable.aB()))), out completedCount);
                StartMeasuring();
                return;
            }

            if (messageKeys.Any(x => step.Contains(x)))
            {
                // This stops the timer started by the count line. A marker line with no preceding
                // start only resets the stopwatch and reuses the existing samples.
                UpdateRemainingEstimate();
                this.UpdatePercent();

            }
        }
    }//класс
}
