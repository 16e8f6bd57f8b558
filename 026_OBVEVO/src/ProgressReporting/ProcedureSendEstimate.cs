using System;
using System.Linq;
using OBVEVO.DataExchange.DataTransferForm;

namespace ProgressReporting
{    
    /// <summary>
    /// Оценка процесса передачи данных на витрину
    /// </summary>
    internal class ProcedureSendEstimate : ProgressEstimateBase, IProgressEstimate
    {
        private const string StartingMsg = "Передаём данные по процедуре";

        private const string SendingSuccessMsg = "..Отправка прошла успешно.";

        private const string SendingServerError = "..Ошибка при отправке объектов на витрину данных с целью подготовки к торгам.";

        private const string SendingDbErrorMsg = "..Ошибка при работе с базой данных.";

        private const long DefaultStageTicks = 10000000L;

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

        /// <summary>
        /// Конструктор
        /// </summary>
        /// <param name="proceduresNum">Количество процедур</param>
        public ProcedureSendEstimate(int proceduresNum)
        {
            ProcedureCount = proceduresNum;

            StageMessages = new string[]{
                    SendingSuccessMsg,
                    SendingServerError,
                    SendingDbErrorMsg
                };

            // The constructor neither stops the timer nor updates progress, so Progress and
            // RemainTime stay 0 until the first end message.
            StageTimer = new DataTransferStageTimer(DefaultStageTicks);
        }

        /// <summary>
        /// Оценка прогресса по сообщению о передаче данных
        /// </summary>
        /// <param name="message">Сообщение о передаче данных</param>
        public void EstimateProgress(string message)
        {
            if (message.Contains(StartingMsg))
            {
                // The procedure number is taken from the text before the first ')'. Failed parsing
                // gives 0, and a missing ')' throws.
                var processedProcedureNumberStr = message.Substring(0, message.IndexOf(")"));
                int.TryParse(processedProcedureNumberStr, out CompletedCount);
                StartTimer();

                return;

            }
            else if (StageMessages.Any(x => message.Contains(x)))
            {
                StopTimer();
                UpdateProgress();
            }
        }
    }
}
