/*
 * Declares passport-document calls that read and save data, look up a subdivision by code, and
 * read scan-link settings, on top of the inherited lookups.
 */
namespace OBVEVO.WebForms.Interfaces.BrowsersExternal.PassportDocument
{
    /// <summary>
    /// An implementing class also has to supply GetSubdivisionByQuery and GetSearchOptions from
    /// IExternalPassportProps.
    /// </summary>
    public interface IExternalPassportDocument : IExternalPassportProps
    {
        string GetViewContent();

        void SaveContent(string passportData);

        string GetSubdivisionByCode(string code);

        /// <summary>
        /// The mode flag comes back as a string, not a bool.
        /// </summary>
        string GetIsShortMode();

        string GetPassportScanLinkSettings();

        string ClickPassportScanLink(string linkSettingsJSON);
    }
}
