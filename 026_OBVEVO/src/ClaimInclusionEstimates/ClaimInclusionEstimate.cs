/*
 * Turns log messages about adding parameters of published ЕФРСБ notices on included creditor
 * claims into progress over a given number of procedures. Each start message gives the count of
 * procedures already done and starts the inherited stage timer. The completion message stops the
 * timer and calls the inherited UpdateProgress.
 */
namespace ClaimInclusionEstimates
{
    using System;
    using System.Linq;
    using ProgressReporting;
    using OBVEVO.DataExchange.DataTransferForm;

    internal class ClaimInclusionEstimate : ProgressEstimateBase, IProgressEstimate
    {
        private const long TimeEstimate = 120000L;
        private const string AddingParamsMessage = "Добавляем параметры опубликованного сообщения о включении заявленных требований кредитора";

        public const string CheckStartMessage = "Проверка объявлений ЕФРСБ о включении заявленных требований в реестр";

        private const string AddedParamsMessage = "Завершили добавление параметров опубликованного сообщения о включении заявленных требований кредитора";

        public const string CheckDoneMessage = "Завершили проверку объявлений ЕФРСБ о включении заявленных требований в реестр";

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

        public ClaimInclusionEstimate(int proceduresNum)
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
                // Start messages begin with the procedure number before the first ')'. For
                // example, "4) Добавляем ..." yields "4", which parses to 4.
                var processedProcedureNumberStr = message.Substring(0, message.IndexOf(")"));

                // If parsing fails, TryParse writes 0 into CompletedCount.
                int.TryParse(processedProcedureNumberStr, out this.CompletedCount);

                this.StartTimer();
            }
            else if (this.StageMessages.Any(e => message.Contains(e)))
            {
                // The completion text does not contain the start text, so it skips the first
                // branch and reaches this one.
                this.StopTimer();
                this.UpdateProgress();
            }
        }
    }
}
