/*
 * Tracks progress of one data transfer stage by matching each log message passed to
 * EstimateProgress against the stage's start and completion texts. A start message carries the
 * number of the procedure being handled; it is parsed into the base class's currentProcedure
 * before RecalculateRemainTime runs. A completion message sets progress to 100 and remaining time
 * to zero, and other messages change nothing.
 */
using System;
using System.Linq;
using System.Windows.Forms;

namespace OBVEVO.CaseBook.DataTransferForm
{
    class ArchiveImportProgressEstimator : ProgressEstimator, IProgressEstimate
    {
        public int Progress { get => progress; protected set => progress = value; }

        public long RemainTime { get => remainTime; protected set => remainTime = value; }

        const long STAGE1_TIME = 120000;
        const string STAGE1_COMMAND = "Начали учёт объявлений ЕФРСБ в свойствах процедуры";
        const string STAGE1_COMPLETE = "Завершили учёт объявлений ЕФРСБ в свойствах процедуры";
        
        public const string ICON_TEXT = "Проверка объявлений ЕФРСБ о введении процедуры";
        public const string PROGR_TEXT = "Завершили проверку объявлений ЕФРСБ о введении процедуры";

        public ArchiveImportProgressEstimator(int proceduresNum)
        {
            this.proceduresNum = proceduresNum;
            stageCompletionCommands = new[] { STAGE1_COMPLETE };
            timer = new DataTransferStageTimer(STAGE1_TIME);
        }

        public void EstimateProgress(string message)
        {
            if (message.Contains(STAGE1_COMMAND))
            {
                var procNumStr = message.Substring(0, message.IndexOf(")"));
                // The procedure number is the text before the first ')', so "12) Начали учёт..."
                // gives 12; a start message without ')' makes IndexOf return -1 and Substring
                // throw, and unparsable text leaves currentProcedure at 0.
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
