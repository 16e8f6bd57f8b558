/*
 * Reports a fixed estimate for its stage: progress stays 0 and remaining time is one constant,
 * whatever message arrives.
 */
namespace OBVEVO.CaseBook.DataTransferForm.Stages
{
    internal class CheckBankruptFilesStage : IProgressEstimate
    {
        //стандартное разумное время работы
        private const long defaultTime = 600000000;

        public int Progress => 0;

        public long RemainTime => defaultTime;

        public void EstimateProgress(string message)
        {
        }
    }
}
