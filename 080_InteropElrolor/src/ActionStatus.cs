/*
 * Lifecycle states an action passes through.
 */
namespace Interop.Elrolor
{
    public enum ActionStatus
    {
        NonExecuted,
        CheckScriptBeforeExecution,
        ProcessSciptExecution,
        CheckScriptExecutionAfterProcess,
        ActionExecuted,
        ActionError
    }

    
}
