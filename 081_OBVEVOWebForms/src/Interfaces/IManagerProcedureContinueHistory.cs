/*
 * Continuation history form calls: read and set content as JSON, add or edit dates, confirm a
 * deletion, open instructions, or close.
 */
namespace OBVEVO.WebForms.Interfaces
{
    public interface IManagerProcedureContinueHistory
    {
        string GetContent();
        void CloseForm();
        string AddProcedureContinueDate();
        string EditProcedureContinueDate(string jsonProcedureContinueInfo);
        bool ShowConfirmItemDelete();
        void SetContent(string jsonProcedureContinueDates);
        void OpenInstruction();
    }
}
