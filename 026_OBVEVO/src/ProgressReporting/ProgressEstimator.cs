/*
 * Tracks progress of the Word report stage by reading log messages. A message containing the
 * stage-entry text supplies the completed count and starts the stage timer. A message containing
 * any stage-end text stops the timer and updates progress. The counters, timer and values reported
 * by Progress and RemainTime come from ProgressEstimateBase.
 */
using System;
using System.Linq;
using OBVEVO.DataExchange.DataTransferForm;

namespace ProgressReporting
{
	internal class ProgressEstimator : ProgressEstimateBase, IProgressEstimate
	{
		/// <summary>
		/// Passed as the limit to the DataTransferStageTimer created in the constructor.
		/// </summary>
		private const long _remainTimeMax = 10000000;
		
        private const string CommonProceduresInsufficient =
            "Поскольку учётная группа \"Средства должника\" отсутствует";

        private const string NumberIsNotDeterminedBecauseNotRegisteredAccount =
            "Поскольку не зарегистрирован ни один счет должника";

        private const string AccountIsNotConfiguredAsMainMessage =
            "Поскольку ни один из счетов должника не назначен основным";

        private const string AUCommonProceduresInsufficientMessage =
            "Поскольку учётная группа \"Собственные средства АУ\" отсутствует";

        private const string SaveReportInWORDBadStateMessage =
            "Произошла ошибка во время подготовки к добавлению расходов по объявлениям ЕФРСБ";

		private const string SaveReportInWORDFinishMessage =
			"Закончили добавление расходов по объявлениям ЕФРСБ";

		private const string SaveReportInWORDMoveToReportStageMessage =
			"Добавляем расходы по объявлениям ЕФРСБ";

		public int Progress { get { return ProgressValue; } }

		public long RemainTime { get { return RemainTicks; } }

        /// <summary>
        /// ProcedureCount takes the caller's total, and StageMessages lists the texts that end a
        /// stage, matched later by substring.
        /// </summary>
        public ProgressEstimator(int proceduresNum)
        {
            ProcedureCount = proceduresNum;

			StageMessages = new[]
            {
				SaveReportInWORDFinishMessage, SaveReportInWORDBadStateMessage, NumberIsNotDeterminedBecauseNotRegisteredAccount,
                CommonProceduresInsufficient, AccountIsNotConfiguredAsMainMessage, AUCommonProceduresInsufficientMessage, "Произошла ошибка во время добавления расходов по объявлениям ЕФРСБ"
            };

            StageTimer = new DataTransferStageTimer(_remainTimeMax);
        }

        public void EstimateProgress(string message)
        {
            if (message.Contains(SaveReportInWORDMoveToReportStageMessage))
            {
                // Takes the text before the first ')' as the counter, so a message starting with
                // "12) " yields 12. The message must contain ')', or Substring throws.
                string counter = message.Substring(0, message.IndexOf(")"));

                // If the prefix is not a number, TryParse sets CompletedCount to 0.
                int.TryParse(counter, out CompletedCount);

                StartTimer();
            }
            else if (StageMessages.Any(message.Contains))
            {
                // A stage-end text found anywhere in the message stops the timer and recomputes
                // progress; the entry check above is tested first.
                StopTimer();

                UpdateProgress();
            }
        }
    }
}
