/*
 * Groups three JSON lists into one payload: all register entries, the current register entries,
 * and procedure summaries, each under its own key.
 */
using System.Collections.Generic;
using Newtonsoft.Json;

namespace Dialogs
{
    public class ProcedureRegisters
    {
        /// <summary>
        /// allRegisters
        /// </summary>
        private List<RegisterEntry> allRegisters;
        /// <summary>
        /// None of the lists is created here; a payload without the key leaves the property null,
        /// so callers must check for null before iterating.
        /// </summary>
        [JsonProperty("allRegisters")]
        public List<RegisterEntry> AllRegisters
        {
            get { return this.allRegisters; }
            set { this.allRegisters = value; }
        }

        /// <summary>
        /// currentRegisteres
        /// </summary>
        private List<RegisterEntry> currentRegisteres;
        /// <summary>
        /// The wire key is spelled "currentRegisteres" while the property is CurrentRegisters.
        /// Payloads must use the key string, not the property name.
        /// </summary>
        [JsonProperty("currentRegisteres")]
        public List<RegisterEntry> CurrentRegisters
        {
            get { return this.currentRegisteres; }
            set { this.currentRegisteres = value; }
        }

        /// <summary>
        /// procedures
        /// </summary>
        private List<ProcedureSummary> procedures;
        [JsonProperty("procedures")]
        public List<ProcedureSummary> Procedures
        {
            get { return this.procedures; }
            set { this.procedures = value; }
        }
    }
}
