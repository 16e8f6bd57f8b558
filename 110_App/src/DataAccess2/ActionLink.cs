/*
 * Holds two GUIDs that pair an action with a procedure, as a plain mutable object with no
 * validation and no field-mapping attributes.
 */
using System;
using GARTARO.DBHelpers;

namespace DataAccess2
{
    internal class ActionLink
    {
        private Guid actionId;
        private Guid procedureId;

        public Guid ActionId
        {
            get => this.actionId;
            set => this.actionId = value;
        }

        public Guid ProcedureId
        {
            get => this.procedureId;
            set => this.procedureId = value;
        }
    }
}
