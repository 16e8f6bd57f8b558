/*
 * Runs JavaScript text either without waiting or awaiting its string result.
 */
using System.Threading.Tasks;

namespace GARTARO.MonitoringProcedures.Seed
{
  public interface IWebScriptExecutor
  {
    void ExecuteVoidScriptAsync(string javascript);
    Task<string> ExecuteScriptAsync(string javascript);
  }
}
