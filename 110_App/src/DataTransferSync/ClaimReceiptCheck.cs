/*
 * Follows a second data-transfer step through its status messages. Its message key is
 * StringTable.cWc(), set by the constructor together with totalCount and a ThroughputMeter.
 * Increment treats a message containing StringTable.cWD() as a count report. It parses the leading
 * number into completedCount and calls StartMeasuring. A keyed message calls
 * UpdateRemainingEstimate and then UpdatePercent, and the Count and LongCount properties expose
 * percentDone and remainingTicks.
 */
namespace DataTransferSync
{
    using System;
    using System.Linq;


    /// <summary>
    /// Процесс: Учёт параметров опубликованного уведомления о получении требований кредитора
    /// </summary>
    class ClaimReceiptCheck : App.CreditorDemands.ProgressTaskBase, App.CreditorDemands.ICounter
    {
        private const long Interval = 120000L;

        private const string StartedMessage = "Добавляем параметры опубликованного уведомления о получении требований кредитора";

        private const string FinishedMessage = "Завершили добавление параметров опубликованного уведомления о получении требований кредитора";

        public const string ClaimReceiptCheckTitle = "Проверка объявлений ЕФРСБ о получении требований кредитора";

        public const string ClaimReceiptCheckDoneTitle = "Завершили проверку объявлений ЕФРСБ о получении требований кредитора";

        #region Конструктор

        public ClaimReceiptCheck(int num_pack_to_send)
        {
            totalCount = num_pack_to_send;
            messageKeys = new string[] { App.Resources.StringTable.cWc() };
            // 120000L here equals Interval.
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
            // The count branch runs first and returns, so a count message never reaches the key
            // check.
            if (message.Contains(App.Resources.StringTable.cWD()))
            {
                // completedCount takes the integer before the first aB(), or 0 when that prefix is
                // not a number. A message lacking aB() makes Substring(0, -1) throw
                // ArgumentOutOfRangeException.
                int.TryParse(message.Substring(0, message.IndexOf(App.Resources.StringTable.aB())), out completedCount);
                this.StartMeasuring();
                return;
            }

            // The key is matched as a substring anywhere in the message.
            if (messageKeys.Any(item => message.Contains(item)))
            {
                this.UpdateRemainingEstimate();
                UpdatePercent();
            }
        }
        #endregion
    }
}
