/*
 * Declares a subdivision lookup and a search options read.
 */
namespace OBVEVO.WebForms.Interfaces.BrowsersExternal.PassportDocument
{
    public interface IExternalPassportProps
    {
        /// <summary>
        /// code defaults to null, so callers can search by query alone.
        /// </summary>
        string GetSubdivisionByQuery(string query, string code = null);

        string GetSearchOptions();
    }
}
