/*
 * Lets only Superuser and Leader delete a procedure. Empl, Guest, None, NoAccess and unknown
 * levels are refused, and only the single-level check is overridden.
 */
using GARTARO.Domain;
using GARTARO.UserPermission.CommandRuleBase;
using System;

namespace GARTARO.UserPermission.CommandRules.ManagerProcedure
{
    /// <summary>
    /// The attribute key is DeleteManagerProcedure, which differs from the class name, so lookups
    /// by key must use that string.
    /// </summary>
    [CommandRule("DeleteManagerProcedure")]
    class DeleteProcedureCommandRule : CommandRule
    {
        public override string Description
        {
            get { return String.Format("Удалить процедуру"); }
        }

        public override string WarningMessage
        {
            get
            {
                return base.WarningMessage;
            }
        }

        public override bool IsAvailable(int accessLevel)
        {
            // Unknown integers reach the default branch and are refused.
            var userRole = (CommandUserRole)accessLevel;
            switch (userRole)
            {
                case CommandUserRole.None:      return false;
                case CommandUserRole.Superuser: return true;
                case CommandUserRole.Leader:    return true;
                case CommandUserRole.Empl:      return false;
                case CommandUserRole.Guest:     return false;
                case CommandUserRole.NoAccess:  return false;
                default:                        return false;
            }
        }
    }
}
