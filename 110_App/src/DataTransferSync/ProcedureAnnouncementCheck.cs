/*
 * Follows the data-transfer step that records announcements in procedure properties. The
 * constructor keeps StringTable.cWd() as the key, stores num_pack_to_send as totalCount and sets
 * up a ThroughputMeter with period 120000. Increment reads a completed count from messages with
 * StringTable.cWE() and calls StartMeasuring. For keyed messages it calls UpdateRemainingEstimate
 * and then UpdatePercent. Two pairs of public titles cover procedure introduction and procedure
 * completion.
 */
namespace DataTransferSync
{
    using System;
    using System.Linq;


    /// <summary>
    /// Понуждение к синхронизации свойств процедуры
    /// </summary>
    class ProcedureAnnouncementCheck : App.CreditorDemands.ProgressTaskBase, App.CreditorDemands.ICounter
    {
        private const long Interval = 120000L;

        private const string StartedMessage = "Начали учёт объявлений ЕФРСБ в свойствах процедуры";

        private const string FinishedMessage = "Завершили учёт объявлений ЕФРСБ в свойствах процедуры";

        /// <summary>
        /// Together with the next three constants, this gives titles for introduction and
        /// completion checks that other code can show.
        /// </summary>
        public const string ProcedureIntroductionCheckTitle = "Проверка объявлений ЕФРСБ о введении процедуры";

        public const string ProcedureIntroductionCheckDoneTitle = "Завершили проверку объявлений ЕФРСБ о введении процедуры";

        public const string ProcedureCompletionCheckTitle = "Проверка объявлений ЕФРСБ о завершении процедуры";

        public const string ProcedureCompletionCheckDoneTitle = "Завершили проверку объявлений ЕФРСБ о завершении процедуры";

        #region Конструктор

        public ProcedureAnnouncementCheck(int num_pack_to_send)
        {
            totalCount = num_pack_to_send;
            messageKeys = new string[] { App.Resources.StringTable.cWd() };
            throughput = new App.CreditorDemands.ThroughputMeter(120000L);
        }

        #endregion

        #region Реализация интерфейса

        public int Count
        {
            get { return percentDone; }
            protected set { percentDone = value; }
        }

        public long LongCount
        {
            get { return remainingTicks; }
            protected set { remainingTicks = value; }
        }

        #endregion

        #region Методы

        public void Increment(string message)
        {
            // Count messages return before the key test, so one message never does both.
            if (message.Contains(App.Resources.StringTable.cWE()))
            {
                // The integer before the first aB() goes into completedCount, for example "5"
                // gives 5, and a non-number gives 0. A message without aB() makes Substring throw
                // ArgumentOutOfRangeException.
                int.TryParse(message.Substring(0, message.IndexOf(App.Resources.StringTable.aB())), out completedCount);
                this.StartMeasuring();
                return;
            }

            // Matching is by substring, so the key can appear anywhere in the text.
            if (messageKeys.Any(item => message.Contains(item)))
            {
                this.UpdateRemainingEstimate();
                UpdatePercent();
            }
        }

        #endregion


    }
}
