/*
 * Form calls to read content, to save JSON and close, or to close.
 */
namespace OBVEVO.WebForms.Interfaces
{
    public interface IAddProcedureContinueDate
    {
        string GetContent();
        void SaveAndClose(string contentJson);
        void CloseForm();
    }
}
