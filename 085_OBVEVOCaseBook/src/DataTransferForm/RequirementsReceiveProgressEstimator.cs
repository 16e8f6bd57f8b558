/*
 * Estimates progress for the stage that adds parameters of published notices about received
 * creditor claims, using log messages given to EstimateProgress. A start message provides the
 * leading procedure number, stored in currentProcedure before the base class recalculates the
 * remaining time. A completion message sets progress to 100 and remaining time to zero, and any
 * other message is ignored.
 */
using System;
using System.Linq;
using System.Windows.Forms;

namespace OBVEVO.CaseBook.DataTransferForm
{
    class RequirementsReceiveProgressEstimator : ProgressEstimator, IProgressEstimate
    {
        public int Progress { get => progress; protected set => progress = value; }

        public long RemainTime { get => remainTime; protected set => remainTime = value; }

        const long STAGE1_TIME = 120000;
        const string STAGE1_COMMAND = "Добавляем параметры опубликованного уведомления о получении требований кредитора";
        const string STAGE1_COMPLETE = "Завершили добавление параметров опубликованного уведомления о получении требований кредитора";

        public const string ICON_TEXT = "Проверка объявлений ЕФРСБ о получении требований кредитора";
        public const string PROGR_TEXT = "Завершили проверку объявлений ЕФРСБ о получении требований кредитора";

        public RequirementsReceiveProgressEstimator(int proceduresNum)
        {
            this.proceduresNum = proceduresNum;
            // Completion is tested only for messages that do not contain the start text.
            stageCompletionCommands = new[] { STAGE1_COMPLETE };
            timer = new DataTransferStageTimer(STAGE1_TIME);
        }

        public void EstimateProgress(string message)
        {
            if (message.Contains(STAGE1_COMMAND))
            {
                var procNumStr = message.Substring(0, message.IndexOf(")"));
                // For "25) Добавляем параметры..." the parsed value is 25; if the prefix is not a
                // number, currentProcedure becomes 0.
                int.TryParse(procNumStr, out currentProcedure);
                RecalculateRemainTime();
            }
            else if (stageCompletionCommands.Any(age => message.Contains(age)))
            {
                Progress100();
                SetRemainTimeZero();
            }
        }
    }
}
