/*
 * Minimal form contract: close it, or invoke a script with arguments.
 */
namespace GARTARO.Debtor.Seed.Interfaces
{
    public interface IWebForm
    {
        void Close();
        void InvokeScript(string script, params object[] args);
    }
}
