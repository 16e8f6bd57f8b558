using System;
using System.Collections.Generic;

using GARTARO.Data.CS.ImportBankStatement.Model;
using App.Contacts;
using BankStatementImport;

namespace GARTARO.Data.CS.ImportBankStatement.Forms
{
    /// <summary>
    /// Класс, содержащий информацию о состоянии окна ввода.
    /// </summary>
    internal class BankImportState
    {
        /// <summary>
        /// Объект, содержащий выписку банковского счета.
        /// </summary>
        private BankStatementImporter bo;

        /// <summary>
        /// Список, содержащий операции.
        /// </summary>
        private IList<BankStatementRow> operations;

        /// <summary>
        /// Индекс обрабатываемой операции.
        /// </summary>
        private Int32 operationIndex;

        /// <summary>
        /// Идентификатор процедуры.
        /// </summary>
        private Guid manProcId;

        /// <summary>
        /// Информация о счетах для обработки операции.
        /// </summary>
        private BankAccountInfo accountInfo;

        /// <summary>
        /// Класс, поставляющий объекты из банковского шлюза.
        /// </summary>
        private IBankStatementBridge bankStatementBridge;

        /// <summary>
        /// Словарь сумм по требованиям, связанных со счетом.
        /// </summary>
        private Dictionary<Guid, Decimal> connectedClaimSums;

        /// <summary>
        /// Словарь сумм по расходам, связанным со счетом.
        /// </summary>
        private Dictionary<Guid, Decimal> connectedOutcomeSums;

        /// <summary>
        /// Возвращает или задает объект, содержащий выписку банковского счета.
        /// </summary>
        public BankStatementImporter BankOperation
        {
            // The setter does no checking, so any value, including null, is accepted until
            // IsReadyToImport is called.
            get { return bo; }
            set { bo = value; }
        }

        /// <summary>
        /// Возвращает или задает список, содержащий операции.
        /// </summary>
        public IList<BankStatementRow> OperationList
        {
            get { return operations; }
            set { operations = value; }
        }

        /// <summary>
        /// Возвращает или задает индекс обрабатываемой операции.
        /// </summary>
        public Int32 OperationIndex
        {
            // Any integer is accepted here. Bounds are checked only in IsReadyToImport, against
            // the list in place at that moment.
            get { return operationIndex; }
            set { operationIndex = value; }
        }

        /// <summary>
        /// Возвращает или задает идентификатор процедуры.
        /// </summary>
        public Guid ManProcId
        {
            get { return manProcId; }
            set { manProcId = value; }
        }

        /// <summary>
        /// Возвращает или задает информацию о счетах для обработки операции.
        /// </summary>
        public BankAccountInfo AccountInfo
        {
            get { return accountInfo; }
            set { accountInfo = value; }
        }

        /// <summary>
        /// Возвращает или задает класс, поставляющий объекты из банковского шлюза.
        /// </summary>
        public IBankStatementBridge BankStatementBridge
        {
            get { return bankStatementBridge; }
            set { bankStatementBridge = value; }
        }

        /// <summary>
        /// Возвращает или задает словарь сумм по расходам, связанным со счетом.
        /// </summary>
        public Dictionary<Guid, Decimal> ConnectedOutcomeSums
        {
            get { return connectedOutcomeSums; }
            set { connectedOutcomeSums = value; }
        }

        /// <summary>
        /// Возвращает или задает словарь сумм по требованиям, связанных со счетом.
        /// </summary>
        public Dictionary<Guid, Decimal> ConnectedClaimSums
        {
            get { return connectedClaimSums; }
            set { connectedClaimSums = value; }
        }

        /// <summary>
        /// Проверяет корректность состояния.
        /// </summary>
        /// <returns>Признак корректности состояния.</returns>
        public Boolean IsReadyToImport()
        {
            // The checks only look for values that have not been set. They do not check that the
            // statement, the list and the index belong to the same import.
            if (BankOperation == null) return false;
            if (OperationList == null) return false;
            // The index is checked against the list it points into, so the list check above must
            // run first. A valid index runs from 0 to Count - 1; an empty list fails for every
            // index, so there is nothing to import.
            if (OperationIndex < 0 || OperationIndex >= OperationList.Count) return false;
            // Guid.Empty stands for a procedure that has not been set. Since Guid is a value type,
            // this field is never null, so the empty value is the only one rejected here.
            if (ManProcId == Guid.Empty) return false;
            if (AccountInfo == null) return false;
            if (BankStatementBridge == null) return false;
            // An empty dictionary passes this check. Only a missing dictionary blocks the import,
            // so no linked expenses is a valid state.
            if (ConnectedOutcomeSums == null) return false;
            if (ConnectedClaimSums == null) return false;

            return true;
        }
    }
}
