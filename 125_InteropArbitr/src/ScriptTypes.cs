/*
 * Chooses the resource-name suffix ScriptLoader uses for an action's script.
 */
namespace Interop.Arbitr
{
    public enum ScriptTypes 
    {
        ProcessScript   = 0,
        CheckScript     = 1,
        EmptyType       = 2,
    }
}
