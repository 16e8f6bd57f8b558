using System;

namespace App.Procedures
{
    // Объект передачи информации о должнике
    internal class ProcedureDetails
    {
        // ID должника
        private Guid debtorId;

        // ID менеджера дела
        private Guid managerId;

        // ID процедуры
        private Guid manprocId;

        // Номер дела в суде
        private string caseNumber;

        // Судья
        private string judgeName;

        // ИНН
        private string debtorInn;

        // ОГРН
        private string debtorOgrn;

        // СНИЛС
        private string debtorSnils;

        // ID должника
        public Guid DebtorId
        {
            get { return debtorId; }
            set { debtorId = value; }
        }

        // ID менеджера дела
        public Guid ManagerId
        {
            get { return managerId; }
            set { managerId = value; }
        }

        // ID процедуры
        public Guid ManprocId
        {
            get { return manprocId; }
            set { manprocId = value; }
        }

        // Номер дела в суде
        public string CaseNumber
        {
            // Filled from the verdict_id column of ManagerProcedure, so this holds whatever that
            // column stores under the case-number name.
            get { return caseNumber; }
            set { caseNumber = value; }
        }

        // Судья
        public string JudgeName
        {
            get { return judgeName; }
            set { judgeName = value; }
        }

        // ИНН
        public string DebtorInn
        {
            get { return debtorInn; }
            set { debtorInn = value; }
        }

        // ОГРН
        public string DebtorOgrn
        {
            get { return debtorOgrn; }
            set { debtorOgrn = value; }
        }

        // СНИЛС
        public string DebtorSnils
        {
            get { return debtorSnils; }
            set { debtorSnils = value; }
        }

        /// <summary>
        /// Plain data holder with no validation; any property may stay null or Guid.Empty until a
        /// loader fills it. Only the three Guid ids are non-nullable; the string fields are null
        /// when the database column is NULL.
        /// </summary>
        public ProcedureDetails()
        {
        }
    }
}
