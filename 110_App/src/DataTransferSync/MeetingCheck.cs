/*
 * Follows the data-transfer step for meeting announcements. The constructor stores
 * num_pack_to_send in totalCount, uses StringTable.cWe() as the key and creates a ThroughputMeter
 * over 120000. In Increment, a message with StringTable.cWF() sets completedCount from its leading
 * number and calls StartMeasuring. A keyed message calls UpdateRemainingEstimate and then
 * UpdatePercent.
 */
namespace DataTransferSync
{
    using System;
    using System.Linq;


    /// <summary>
    /// Понуждение к учёту объявлений о собраниях
    /// </summary>
    class MeetingCheck : App.CreditorDemands.ProgressTaskBase, App.CreditorDemands.ICounter
    {
        private const long Interval = 120000L;

        private const string StartedMessage = "Начали учёт объявлений ЕФРСБ в собраниях";

        private const string FinishedMessage = "Завершили учёт объявлений ЕФРСБ в собраниях";

        public const string MeetingCheckTitle = "Проверка объявлений ЕФРСБ о собраниях";

        public const string MeetingCheckDoneTitle = "Завершили проверку объявлений ЕФРСБ о собраниях";

        #region Конструктор
        public MeetingCheck(int num_pack_to_send)
        {
            totalCount = num_pack_to_send;
            messageKeys = new string[] { App.Resources.StringTable.cWe() };
            throughput = new App.CreditorDemands.ThroughputMeter(120000L);
        }

        #endregion

        #region Реализация интерфейса

        public int Count
        {
            get { return percentDone; }
            // The setter is protected; outside code only reads percentDone through Count.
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
            // Count reports are handled first and end the call, so they skip the estimate update.
            if (message.Contains(App.Resources.StringTable.cWF()))
            {
                // For a message starting "12" before aB(), completedCount becomes 12; a
                // non-numeric prefix gives 0. If aB() is missing, Substring throws
                // ArgumentOutOfRangeException.
                int.TryParse(message.Substring(0, message.IndexOf(App.Resources.StringTable.aB())), out completedCount);
                this.StartMeasuring();
                return;
            }

            // Any matches the key as a substring anywhere in the message.
            if (messageKeys.Any(item => message.Contains(item)))
            {
                this.UpdateRemainingEstimate();
                UpdatePercent();
            }
        }
        #endregion

    }
}
