using System.Windows.Forms;

namespace OBVEVO.Common.CS.Sys
{
  public enum State
  {
    /// <summary>
    /// The process has started.
    /// </summary>
    StartProcess,

    /// <summary>
    /// The process failed.
    /// </summary>
    ErrorProcess,

    /// <summary>
    /// The process was cancelled, either by the user or by some other means. If this is
    ///	raised, the application should treat the lack of a THREAD_PROC_END event as the
    ///	end of the process.
    /// </summary>
    CancelProcess,

    /// <summary>
    /// There was some problem completing the process and at least part of it
    /// </summary>
    WarningProcess,


    /// <summary>
    /// The process finished. After CancelProcess it may never be raised.
    /// </summary>
    EndProcess,

   }


  



}
