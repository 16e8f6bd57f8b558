using System;
using System.Collections.Generic;
using OBVEVO.Data;

namespace GARTARO.Data.CS.ImportBankStatement.DAO
{
    /// <summary>
    /// Data access for importing a bank statement into a bankruptcy procedure. Most queries are
    /// scoped by the procedure id (manprocId).
    /// </summary>
    public interface IBankStatementDAO
    {
        /// <summary>
        /// Получить контрагента по ИНН
        /// </summary>
        ContactDS GetContactsByInn(string inn);
        /// <summary>
        /// Получить список контактов по ид
        /// </summary>
        ContactDS GetContactById(Guid contactId);
        /// <summary>
        /// Поиск операции по сумме, дате и номеру документа 
        /// (если таковых нет, то по сумме и дате с пустым номером документа)
        /// </summary>
        AccountDS GetAccountTransactionsBySumAndDateAndDocNumberAndAccountId(Guid manprocId, decimal sum, DateTime date, string docNumber, Guid accountId);
        /// <summary>
        /// Получить список исходящих операций по счету, сумме и процедуре
        /// </summary>
        AccountDS GetNotConfirmedOutcomesByManprocIdAndSumAndAccountId(Guid manprocID, decimal sum, Guid accountId);
        /// <summary>
        /// Сохранение информации о выписке
        /// </summary>
        void SaveBankStatementInfo(CreditorRegistryDS registryDS, CreditorRegistryDS claimsDS, AccountDS addingAccountTransactionsDS, AccountDS updatingAccountTransactionDS, CreditorRegistryDS historyDS);
        /// <summary>
        /// получение списка cчетов для выписки
        /// </summary>
        DeptorAccountDS GetDebtorAccountsInfo(Guid manprocId);
        /// <summary>
        /// Выбор групп счетов по процедуре
        /// </summary>
        AccountDS GetAccountGroupsByProcedure(Guid manprocId);
        /// <summary>
        /// Выбор долгов должников по процедуре
        /// </summary>
        DeptorsDebtDS GetDeptorsDebtByProcedure(Guid manprocId);
        /// <summary>
        /// Получений списка категорий (статей отчета) по типу 
        /// </summary>
        IEnumerable<string> GetCategoriesByType(string categoryType);
        /// <summary>
        /// Получение очереди для номер жалобы
        /// </summary>
        int GetClaimNumberLine(Guid manprocId, int queue);
        /// <summary>
        /// Выбор операции по id
        /// </summary>
        AccountDS GetAccountTransactionById(Guid transactionId);
        /// <summary>
        /// Сохранение лога подтверждения операций 
        /// </summary>
        void SaveConfirmedAccountTransactionLog(LogsDS logDS);
        /// <summary>
        /// Выбор счетов должника по id
        /// </summary>
        DeptorAccountDS GetDeptorAccountByIds(IEnumerable<Guid> deptorAccountIds);
        /// <summary>
        /// Поиск типа процедуры процедуры по id
        /// </summary>
        Guid GetProcedureTypeIdByManprocId(Guid manprocId);
        /// <summary>
        /// Выборка жалобы по manprocId, по которой формируется новая запись
        /// </summary>
        CreditorRegistryDS GetCurrentCreditorRegistryByManprocId(Guid manprocId);
    }
}
