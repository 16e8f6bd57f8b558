/*
 * Says whether a launch happens before or after script execution.
 */
namespace Interop.Arbitr
{
    public enum LaunchMonent
    {
        BeforeScriptExecition	=0,
        AfterScriptExecution	=1
    }
}
