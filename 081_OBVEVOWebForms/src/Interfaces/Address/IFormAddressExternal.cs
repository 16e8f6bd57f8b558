/*
 * FormAddress implements these calls: it returns the address and options as JSON, accepts the
 * edits and cancels.
 */
namespace OBVEVO.WebForms.Interfaces.Address
{
    interface IFormAddressExternal
    {
        string GetViewContent();

        string GetAddressOptions();

        void SetContent(string jsonAddressContent);

        void CloseForm();
    }
}
