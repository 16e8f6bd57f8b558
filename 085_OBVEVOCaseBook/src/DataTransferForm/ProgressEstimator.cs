using System;

namespace OBVEVO.CaseBook.DataTransferForm
{
    /// <summary>
    /// The base of the transfer window's one-stage estimators: they count the procedures a
    /// stage has reached, "N) ..." in the stage's messages, and the stage's timer averages the time of one procedure.
    /// </summary>
    abstract class ProgressEstimator
    {
        protected int progress;

        protected long remainTime;

        /// <summary>The procedures of the run.</summary>
        protected int proceduresNum;

        /// <summary>The number of the procedure the stage has reached (1 for the first).</summary>
        protected int currentProcedure;

        /// <summary>The messages that end the stage.</summary>
        protected string[] stageCompletionCommands;

        protected DataTransferStageTimer timer;

        /// <summary>
        /// A procedure begins: the time of the one before goes into the average, the procedures before it count as
        /// done and the rest, this one included, take the average time each.
        /// </summary>
        protected void RecalculateRemainTime()
        {
            timer.Stop();
            timer.Start();
            var done = Math.Max(0, currentProcedure - 1);
            progress = proceduresNum <= 0 ? 100 : Math.Min(100, done * 100 / proceduresNum);
            remainTime = timer.GetAverageTime() * Math.Max(0, proceduresNum - done);
        }

        protected void Progress100()
        {
            timer.Stop();
            progress = 100;
        }

        protected void SetRemainTimeZero()
        {
            remainTime = 0;
        }
    }
}
