/*
 * Mass payment calls, grouped as the inline comments mark: loading and saving claims with a yes/no
 * prompt, the procedure type and builder check, instructions and an Excel export, and the bank
 * account model with a form for adding accounts.
 */
using System.Security.Permissions;

namespace OBVEVO.WebForms.Interfaces
{
    public interface IMassPaymentExternal
    {
        // основное
        bool AlertYesNo(string message);

        string GetClaims();

        void SaveClaimPayments(string jsonClaims);

        // юридические лица
        string GetProcedureTypeString();

        bool IsBuilder();

        void OpenInstruction();

        void OpenExcel(string dataJson);

        // банки
        string GetAccountModel();

        string OpenAddingAccountForm(bool isMain);

        void DoSendStatisticToDatamart(int statisticNumber);
    }
}
