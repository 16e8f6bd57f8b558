/*
 * Follows the meetings stage of a data transfer by reading the log messages given to
 * EstimateProgress. When a message contains the start text, the leading procedure number is stored
 * in currentProcedure and the base class recalculates the remaining time. When it contains the
 * completion text, progress becomes 100 and remaining time zero; any other message is ignored.
 */
using System;
using System.Linq;
using System.Windows.Forms;

namespace OBVEVO.CaseBook.DataTransferForm
{
    class MeetingsArchiveImportMimelioProgressEstimator : ProgressEstimator, IProgressEstimate
    {
        public int Progress { get => progress; protected set => progress = value; }

        public long RemainTime { get => remainTime; protected set => remainTime = value; }

        const long STAGE1_TIME = 120000;
        const string STAGE1_COMMAND = "Начали учёт объявлений ЕФРСБ в собраниях";
        const string STAGE1_COMPLETE = "Завершили учёт объявлений ЕФРСБ в собраниях";
        
        public const string ICON_TEXT = "Проверка объявлений ЕФРСБ о собраниях";
        public const string PROGR_TEXT = "Завершили проверку объявлений ЕФРСБ о собраниях";

        public MeetingsArchiveImportMimelioProgressEstimator(int proceduresNum)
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
                // Only the text up to the first ')' is parsed, for example "7) Начали учёт..."
                // yields 7; without a ')' Substring throws, and on a parse failure TryParse sets
                // currentProcedure to 0.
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
