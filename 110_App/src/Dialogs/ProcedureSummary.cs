/*
 * Carries a short JSON description of one procedure: its id, the debtor's name and a short name.
 * Lists of these fill ProcedureRegisters.Procedures.
 */
using System;
using Newtonsoft.Json;

namespace Dialogs
{
    public class ProcedureSummary
    {
        /// <summary>
        /// procedureId
        /// </summary>
        private Guid procedureId;
        /// <summary>
        /// An absent "procedureId" key leaves Guid.Empty.
        /// </summary>
        [JsonProperty("procedureId")]
        public Guid ProcedureId
        {
            get { return this.procedureId; }
            set { this.procedureId = value; }
        }

        /// <summary>
        /// debtorName
        /// </summary>
        private string debtorName;
        [JsonProperty("debtorName")]
        public string DebtorName
        {
            get { return this.debtorName; }
            set { this.debtorName = value; }
        }

        /// <summary>
        /// shortName
        /// </summary>
        private string shortName;
        /// <summary>
        /// Kept as a plain string with no length or format check.
        /// </summary>
        [JsonProperty("shortName")]
        public string ShortName
        {
            get { return this.shortName; }
            set { this.shortName = value; }
        }
    }
}
