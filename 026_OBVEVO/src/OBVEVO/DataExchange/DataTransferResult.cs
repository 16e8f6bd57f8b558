/*
 * Outcome of a data transfer; the zero default is Cancel.
 */
namespace OBVEVO.DataExchange
{
  public enum DataTransferResult
  {
    Cancel = 0,
    Error = 1,
    OK = 2,
  }
}
