/*
 * Lets Superuser, Leader and Empl update procedure data and refuses None, Guest, NoAccess and
 * unknown levels. Only the single-level check is overridden in this class.
 */
using GARTARO.Domain;
using GARTARO.UserPermission.CommandRuleBase;
using System;

namespace GARTARO.UserPermission.CommandRules.ManagerProcedure
{
    [CommandRule("UpdateManagerProcedure")]
    class UpdateManagerProcedureCommandRule : CommandRule
    {
        public override string Description
        {
            get { return String.Format("Обновление данных процедуры"); }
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
            // The integer is cast without validation, so values with no case fall to default and
            // return false.
            var userRole = (CommandUserRole)accessLevel;
            switch (userRole)
            {
                case CommandUserRole.None:      return false;
                case CommandUserRole.Superuser: return true;
                case CommandUserRole.Leader:    return true;
                case CommandUserRole.Empl:      return true;
                case CommandUserRole.Guest:     return false;
                case CommandUserRole.NoAccess:  return false;
                default:                        return false;
            }
        }
    }
}
