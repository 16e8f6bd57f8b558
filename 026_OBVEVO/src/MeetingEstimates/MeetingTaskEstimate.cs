/*
 * Turns log messages about recording ЕФРСБ notices in meetings into progress over a given number
 * of procedures. A start message supplies the number of procedures already handled and starts the
 * inherited timer. The meeting completion text is the sole stage marker; it stops the timer and
 * calls UpdateProgress.
 */
namespace MeetingEstimates
{
    using System;
    using System.Linq;
    using ProgressReporting;
    using OBVEVO.DataExchange.DataTransferForm;

    internal class MeetingTaskEstimate : ProgressEstimateBase, IProgressEstimate
    {
        private const long TimeEstimate = 120000L;
        private const string MeetingsAccountingStartedMessage = "Начали учёт объявлений ЕФРСБ в собраниях";

        public const string CheckStartMessage = "Проверка объявлений ЕФРСБ о собраниях";

        private const string MeetingsAccountingDoneMessage = "Завершили учёт объявлений ЕФРСБ в собраниях";

        public const string CheckDoneMessage = "Завершили проверку объявлений ЕФРСБ о собраниях";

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

        public MeetingTaskEstimate(int proceduresNum)
        {
            this.ProcedureCount = proceduresNum;
            // This literal has the same text as MeetingsAccountingDoneMessage, so any change to
            // one must be made to the other.
            this.StageMessages = new[]
            {
                "Завершили учёт объявлений ЕФРСБ в собраниях",
            };
            this.StageTimer = new DataTransferStageTimer(TimeEstimate);
        }

        public void EstimateProgress(string message)
        {
            if (message.Contains(MeetingsAccountingStartedMessage))
            {
                // For example, "5) Начали ..." gives "5". The TryParse below writes 0 to
                // CompletedCount if parsing fails.
                var processedProcedureNumberStr = message.Substring(0, message.IndexOf(")"));

                int.TryParse(processedProcedureNumberStr, out this.CompletedCount);

                this.StartTimer();
            }
            else if (this.StageMessages.Any(e => message.Contains(e)))
            {
                this.StopTimer();
                this.UpdateProgress();
            }
        }
    }
}
