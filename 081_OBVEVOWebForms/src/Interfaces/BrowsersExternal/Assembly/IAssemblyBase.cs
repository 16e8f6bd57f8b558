/*
 * Declares two parameterless list queries that both return their results as strings.
 */
namespace OBVEVO.WebForms.Interfaces.BrowsersExternal.Assembly
{
    public interface IAssemblyBase
    {
        string GetAssembliesByManProc();
        string GetAssemblyListByManProcByType();
    }
}
