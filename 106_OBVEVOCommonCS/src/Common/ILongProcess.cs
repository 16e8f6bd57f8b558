/*
 * Contract for a long-running job, started through one parameterless call.
 */
namespace OBVEVO.Common.CS.Common
{
  public interface ILongProcess
  {
    void Do();
  }
}
