/*
 * Tracks whether a rule has not run, is running, or has finished.
 */
namespace Interop.Arbitr
{
    public enum RuleState
    {
        NonExecuted     = 0,
        Execution       = 1,
	    ExecitionComplete=2     
    }
}
