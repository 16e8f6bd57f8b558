/*
 * Exposes a progress value and remaining time, refreshed by calling EstimateProgress.
 */
namespace OBVEVO.CaseBook.DataTransferForm
{
    public interface IProgressEstimate
    {
        int Progress { get; }
        long RemainTime { get; }
        void EstimateProgress(string message);
    }
}
