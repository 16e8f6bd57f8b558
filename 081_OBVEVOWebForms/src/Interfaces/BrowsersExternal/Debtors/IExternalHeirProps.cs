/*
 * Declares the calls that read, save and edit the address of heir details.
 */
namespace OBVEVO.WebForms.Interfaces.BrowsersExternal.Debtors
{
    public interface IExternalHeirProps
    {
        string GetViewContent();

        void Save(string heirInfoJSON);

        string EditAddress(string addressJSON);
    }
}
