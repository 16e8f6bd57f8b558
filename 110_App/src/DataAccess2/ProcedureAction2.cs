/*
 * Holds an action id, a procedure id and a name, each tied by MapToField to a column name for the
 * GARTARO.DBHelpers field mapping.
 */
using System;
using GARTARO.DBHelpers;

namespace DataAccess2
{
    internal class ProcedureAction2
    {
        private Guid actionId;
        private Guid procedureId;
        private string name;

        /// <summary>
        /// The column names in these attributes must match the data source's names exactly.
        /// </summary>
        [MapToField("action_id")]
        public Guid ActionId
        {
            get => this.actionId;
            set => this.actionId = value;
        }

        [MapToField("procedure_id")]
        public Guid ProcedureId
        {
            get => this.procedureId;
            set => this.procedureId = value;
        }

        [MapToField("name")]
        public string Name
        {
            get => this.name;
            set => this.name = value;
        }
    }
}
