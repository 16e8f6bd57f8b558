/*
 * Stages of an action: not run, check and process script steps, then error or completion.
 */
namespace Interop.Arbitr
{
    public enum ActionStatus
    {
        NonExecuted                 = 0,
        CheckScriptBeforeExecution	= 1,
        ProcessSciptExecution		= 2,
        CheckScriptExecution		= 3,
        ProcessScriptExecComplete	= 4,
        ActionError                 = 5,
        ActionProcComplete          = 6
}
}
