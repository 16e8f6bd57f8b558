/*
 * Holds the identifiers and display strings for one arbitration case.
 * MessageRepository.FindContext fills one from a database row, and MessageListForm reads it to
 * fill its header boxes and to pick the key it loads and counts messages by. Each value has a
 * getter and setter method pair with no checks.
 */
using System;

namespace Persistence
{
    /// <summary>
    /// Unset Guid fields stay Guid.Empty and unset strings stay null. The form's FillContext treats
    /// null like an empty string and hides that field.
    /// </summary>
    internal class MessageContext
    {
        private Guid managerId;
        private Guid debtorId;
        private Guid caseId;
        private string managerName;
        private string debtorName;
        private string caseNumber;
        private string courtName;
        private string procedureType;

        public Guid ManagerId() => managerId;
        public void SetManagerId(Guid value) => managerId = value;

        public Guid DebtorId() => debtorId;
        public void SetDebtorId(Guid value) => debtorId = value;

        public Guid CaseId() => caseId;
        public void SetCaseId(Guid value) => caseId = value;

        public string ManagerName() => managerName;
        public void SetManagerName(string value) => managerName = value;

        public string DebtorName() => debtorName;
        public void SetDebtorName(string value) => debtorName = value;

        public string CaseNumber() => caseNumber;
        public void SetCaseNumber(string value) => caseNumber = value;

        public string CourtName() => courtName;
        public void SetCourtName(string value) => courtName = value;

        public string ProcedureType() => procedureType;
        public void SetProcedureType(string value) => procedureType = value;
    }
}
