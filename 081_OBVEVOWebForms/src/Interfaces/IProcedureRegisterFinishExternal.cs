/*
 * Calls for finishing procedure registration: show the debtor, procedure and packet request forms,
 * prepare a Fedresurs message, flags for both of those options, and the view name and content.
 */
using System.Security.Permissions;

namespace OBVEVO.WebForms.Interfaces
{
    public interface IProcedureRegisterFinishExternal
    {
        void ShowDebtorPropertyForm();
        void ShowProcedurePropertyForm();
        void ShowPacketRequest();
        void ReadyCloseForm();
        void PrepareFedresursMessage();
        bool IsProcedureWithPacketRequest();
        bool IsProcedureWithFedresursButton();
        string GetViewName();
        string GetViewContent();
    }
}
