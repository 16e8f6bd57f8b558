/*
 * Turns log messages about recording ЕФРСБ notices in procedure properties into progress over a
 * given number of procedures. The start message carries the count of procedures already handled
 * and starts the inherited stage timer. The completion message is registered as the only stage
 * marker; it stops the timer and calls UpdateProgress. The open-check and close-check messages are
 * public constants that EstimateProgress itself does not match.
 */
namespace EmailAndPropertyEstimates
{
    using System;
    using System.Linq;
    using ProgressReporting;
    using OBVEVO.DataExchange.DataTransferForm;

    internal class PropertiesTaskEstimate : ProgressEstimateBase, IProgressEstimate
    {
        private const long TimeEstimate = 120000L;
        private const string AccountingStartedMessage = "Начали учёт объявлений ЕФРСБ в свойствах процедуры";

        public const string ProcedureOpenCheckStartMessage = "Проверка объявлений ЕФРСБ о введении процедуры";

        private const string AccountingDoneMessage = "Завершили учёт объявлений ЕФРСБ в свойствах процедуры";

        public const string ProcedureOpenCheckDoneMessage = "Завершили проверку объявлений ЕФРСБ о введении процедуры";

        public const string ProcedureCloseCheckStartMessage = "Проверка объявлений ЕФРСБ о завершении процедуры";

        public const string ProcedureCloseCheckDoneMessage = "Завершили проверку объявлений ЕФРСБ о завершении процедуры";

        public int Progress
        {
            get => this.ProgressValue;
            protected set => this.ProgressValue = value;
        }

        public long RemainTime
        {
            get => this.RemainTicks;
            protected set => this.RemainTicks = value;
        }

        public PropertiesTaskEstimate(int proceduresNum)
        {
            this.ProcedureCount = proceduresNum;
            this.StageMessages = new[]
            {
                AccountingDoneMessage,
            };
            this.StageTimer = new DataTransferStageTimer(TimeEstimate);
        }

        public void EstimateProgress(string message)
        {
            if (message.Contains(AccountingStartedMessage))
            {
                // The count is the text before the first ')'. For example, "12) Начали ..." gives
                // "12", so CompletedCount becomes 12.
                var processedProcedureNumberStr = message.Substring(0, message.IndexOf(")"));

                // If parsing fails, CompletedCount is set to 0.
                int.TryParse(processedProcedureNumberStr, out this.CompletedCount);

                this.StartTimer();
            }
            else if (this.StageMessages.Any(e => message.Contains(e)))
            {
                // This branch is reached when the text contains a stage message anywhere;
                // string.Contains matches ordinally and case-sensitively.
                this.StopTimer();
                this.UpdateProgress();
            }
        }
    }
}
