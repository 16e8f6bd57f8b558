/*
 * A single call that opens a URL supplied by the caller.
 */
namespace OBVEVO.WebForms.Interfaces
{

    public interface IAnalyticsExternal 
    {
        void OpenCustomUrl(string url);
    }
}
