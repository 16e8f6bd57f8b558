/*
 * Estimates progress for the stage that adds parameters of published messages about creditor
 * claims included in the register, driven by log messages handed to EstimateProgress. A message
 * containing the start text supplies the current procedure number, which feeds
 * RecalculateRemainTime in the base class. A message containing the completion text forces
 * progress to 100 and remaining time to zero, while unrelated messages leave both values as they
 * were.
 */
using System;
using System.Linq;
using System.Windows.Forms;

namespace OBVEVO.CaseBook.DataTransferForm
{
    class RequirementsAcceptProgressEstimator : ProgressEstimator, IProgressEstimate
    {
        public int Progress { get => progress; protected set => progress = value; }

        public long RemainTime { get => remainTime; protected set => remainTime = value; }

        const long STAGE1_TIME = 120000;
        const string STAGE1_COMMAND = "Добавляем параметры опубликованного сообщения о включении заявленных требований кредитора";
        const string STAGE1_COMPLETE = "Завершили добавление параметров опубликованного сообщения о включении заявленных требований кредитора";

        public const string ICON_TEXT = "Проверка объявлений ЕФРСБ о включении заявленных требований в реестр";
        public const string PROGR_TEXT = "Завершили проверку объявлений ЕФРСБ о включении заявленных требований в реестр";

        public RequirementsAcceptProgressEstimator(int proceduresNum)
        {
            this.proceduresNum = proceduresNum;
            // The completion check runs only when the start text is absent, so a message is never
            // treated as both.
            stageCompletionCommands = new[] { STAGE1_COMPLETE };
            timer = new DataTransferStageTimer(STAGE1_TIME);
        }

        public void EstimateProgress(string message)
        {
            if (message.Contains(STAGE1_COMMAND))
            {
                // A message like "3) Добавляем параметры..." yields "3"; the message must contain
                // ')', otherwise Substring receives -1 and throws.
                var procNumStr = message.Substring(0, message.IndexOf(")"));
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
