/*
 * Callback signature taking one ProgressStopPauseEventArgs argument and returning nothing.
 */
namespace OBVEVO.Common.CS.Common
{
  public delegate void ProgressHandler(ProgressStopPauseEventArgs e);

}
