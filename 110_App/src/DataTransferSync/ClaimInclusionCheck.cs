/*
 * Tracks the progress of one data-transfer step by reading the status messages passed to
 * Increment. The constructor sets totalCount from num_pack_to_send, keeps StringTable.cWb() as the
 * only message key and creates a ThroughputMeter. A message containing StringTable.cWC() carries a
 * completed count, which is stored before StartMeasuring is called. A message containing the key
 * calls UpdateRemainingEstimate and then UpdatePercent. Count and LongCount read the inherited
 * fields percentDone and remainingTicks.
 */
namespace DataTransferSync
{
    using System;
    using System.Linq;

    /// <summary>
    /// Процесс: Учёт параметров опубликованного сообщения о включении требований кредитора
    /// </summary>
    class ClaimInclusionCheck : App.CreditorDemands.ProgressTaskBase, App.CreditorDemands.ICounter
    {
        private const long Interval = 120000L;

        private const string StartedMessage = "Добавляем параметры опубликованного сообщения о включении заявленных требований кредитора";

        private const string FinishedMessage = "Завершили добавление параметров опубликованного сообщения о включении заявленных требований кредитора";

        public const string ClaimInclusionCheckTitle = "Проверка объявлений ЕФРСБ о включении заявленных требований в реестр";

        public const string ClaimInclusionCheckDoneTitle = "Завершили проверку объявлений ЕФРСБ о включении заявленных требований в реестр";

        #region Конструктор

        public ClaimInclusionCheck(int num_pack_to_send)
        {
            totalCount = num_pack_to_send;
            messageKeys = new string[] { App.Resources.StringTable.cWb() };
            // The meter gets 120000L, which is the same value as Interval.
            throughput = new App.CreditorDemands.ThroughputMeter(120000L);

        }

        #endregion

        #region Реализация интерфейса

        public int Count
        {
            get { return percentDone; }
            // Only reading is public; the protected setter writes percentDone directly.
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
            // Count messages are checked first and return early, so a message that also contains
            // the key does not update the estimate.
            if (message.Contains(App.Resources.StringTable.cWC()))
            {
                // The text before the first aB() occurrence must be an integer. A prefix of "37"
                // sets completedCount to 37, and a non-numeric prefix makes TryParse store 0.
                // Without aB(), IndexOf gives -1 and Substring throws ArgumentOutOfRangeException.
                int.TryParse(message.Substring(0, message.IndexOf(App.Resources.StringTable.aB())), out completedCount);
                StartMeasuring();
                return;
            }

            // Any matches by substring, so the key may appear anywhere in the message.
            if (messageKeys.Any(item => message.Contains(item)))
            {
                UpdateRemainingEstimate();
                UpdatePercent();
            }
        }

        #endregion

    }
}
