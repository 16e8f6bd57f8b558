/*
 * Contract for estimating progress and remaining time from status messages.
 */
namespace OBVEVO.DataExchange.DataTransferForm
{
  public interface IProgressEstimate
  {
    int Progress { get; }
    long RemainTime { get; }
    void EstimateProgress(string message);
  }
}
