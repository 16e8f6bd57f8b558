/*
 * Declares two calls that read and save premise details.
 */
namespace OBVEVO.WebForms.Interfaces.BrowsersExternal.Premise
{
    public interface IExternalPremiseProps
    {
        string GetViewContent();

        void Save(string premiseInfoJSON);
    }
}
