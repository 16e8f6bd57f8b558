/*
 * Turns log messages about adding parameters of published ЕФРСБ notices on received creditor
 * claims into progress over a given number of procedures. A start message supplies the count of
 * procedures already processed and starts the inherited timer. The completion message is the only
 * stage marker; it stops the timer and calls UpdateProgress.
 */
namespace ClaimReceiptEstimates
{
    using System;
    using System.Linq;
    using ProgressReporting;
    using OBVEVO.DataExchange.DataTransferForm;

    internal class ClaimReceiptEstimate : ProgressEstimateBase, IProgressEstimate
    {
        private const long TimeEstimate = 120000L;
        private const string AddingParamsMessage = "Добавляем параметры опубликованного уведомления о получении требований кредитора";

        public const string CheckStartMessage = "Проверка объявлений ЕФРСБ о получении требований кредитора";

        private const string AddedParamsMessage = "Завершили добавление параметров опубликованного уведомления о получении требований кредитора";

        public const string CheckDoneMessage = "Завершили проверку объявлений ЕФРСБ о получении требований кредитора";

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

        public ClaimReceiptEstimate(int proceduresNum)
        {
            this.ProcedureCount = proceduresNum;
            this.StageMessages = new[]
            {
                AddedParamsMessage,
            };
            this.StageTimer = new DataTransferStageTimer(TimeEstimate);
        }

        public void EstimateProgress(string message)
        {
            if (message.Contains(AddingParamsMessage))
            {
                // The text before the first ')' is the processed count, so "7) Добавляем ..."
                // gives "7".
                var processedProcedureNumberStr = message.Substring(0, message.IndexOf(")"));

                // If parsing fails, CompletedCount is set to 0.
                int.TryParse(processedProcedureNumberStr, out this.CompletedCount);

                this.StartTimer();
            }
            else if (this.StageMessages.Any(e => message.Contains(e)))
            {
                // CheckStartMessage and CheckDoneMessage are not matched in this method. Only the
                // completion marker reaches this branch.
                this.StopTimer();
                this.UpdateProgress();
            }
        }
    }
}
