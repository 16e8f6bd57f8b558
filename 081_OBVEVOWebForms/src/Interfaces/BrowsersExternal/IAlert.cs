/*
 * Four message calls: info, warning, an error with exception text, and a yes/no prompt that
 * returns the answer as a bool.
 */
namespace OBVEVO.WebForms.Interfaces.BrowsersExternal
{
    public interface IAlert
    {
        void AlertInfo(string message);

        void AlertWarning(string message);

        bool AlertYesNo(string message);

        void AlertError(string message, string exeption);
    }
}
