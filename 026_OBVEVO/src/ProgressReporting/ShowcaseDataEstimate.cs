/*
 * Follows preparing and sending data to the showcase per procedure. A preparing message carries
 * the current procedure number before its first ')', which is parsed into CompletedCount and
 * starts the stage timer. Any of four success or error messages, matched as substrings, stops the
 * timer and recomputes the remaining ticks and percent.
 */
using System;
using System.Linq;
using OBVEVO.DataExchange.DataTransferForm;

namespace ProgressReporting
{
    internal class ShowcaseDataEstimate : ProgressEstimateBase, IProgressEstimate 
    {
        /// <summary>
        /// Свойство типа int Прогресс по процедуре
        /// </summary>
        public int Progress
        {
            get => ProgressValue;
            protected set => ProgressValue = value;
        }

        /// <summary>
        /// Свойство типа long Оценка остатка по времени
        /// </summary>
        public long RemainTime
        {
            get => RemainTicks;
            protected set => RemainTicks = value;
        }

        private const string PreparingCaption = "Готовим данные";
        
        private const string SendingSucsessMsg = "..данные успешно отправлены на витрину.";

        private const string PreparingCompleteMsg = "..успешно отметили на витрине что данные актуальны.";

        private const string SendingError = "Произошла ошибка при отправке данных на витрину по причине:";

        private const string PreparingError = "при подготовке данных для отправки на витрину";

        private const long DefaultStageTicks = 10000000L; 

        public ShowcaseDataEstimate(int proceduresNum)
        {
            StageMessages = new string[] {
                    SendingError,
                    PreparingCompleteMsg,
                    SendingSucsessMsg,
                    PreparingError
                };
            StageTimer = new DataTransferStageTimer(DefaultStageTicks);
            ProcedureCount = proceduresNum;
            // Starting at 1 makes the initial percent 1/N, e.g. 20% for 5 procedures, and the
            // initial remaining time the default ticks times N.
            CompletedCount = 1;
            UpdateProgress();
            StopTimer();
        }

        /// <summary>
        /// Оценка прогресса по сообщению о ходе передачи данных
        /// </summary>
        /// <param name="message">Сообщение о ходе передачи данных</param>
        public void EstimateProgress(string message)
        {
            if (message.Contains(PreparingCaption))
            {

                var processedProcedureNumberStr = message.Substring(0, message.IndexOf(")"));
                // A non-numeric prefix makes TryParse store 0, so the next update reports 0%.
                int.TryParse(processedProcedureNumberStr, out CompletedCount);
                StartTimer();
            }
            else if (StageMessages.Any(x => message.Contains(x)))
            {
                // A stage end does not move the count; only the next preparing message does.
                StopTimer();
                UpdateProgress();
            }
        }
    }
}
