/*
 * Declares the calls of an outcome form. Getters return the model, types, bank accounts, accounts,
 * purposes and contacts as strings, and CreateOutcome takes the model string back and returns a
 * bool.
 */
using System.Security.Permissions;

namespace OBVEVO.WebForms.Interfaces.BrowsersExternal.Account
{
    public interface IAccountTransactionOutcome
    {
        bool CreateOutcome(string model);

        string GetOutcomeType();

        string GetBankAccounts();

        string GetAccounts();

        string GetOutcomePurpose();

        string LoadContacts();

        string GetOutcomeModel();

        bool NewOutcome();

        bool NewBankAccount();
    }
}
