/*
 * Allows updating debtor data for Superuser, Leader and Empl and denies None, Guest, NoAccess and
 * unknown levels. Only the single-level check is overridden in this class, so the list form comes
 * from the base class.
 */
using GARTARO.Domain;
using GARTARO.UserPermission.CommandRuleBase;
using System;

namespace GARTARO.UserPermission.CommandRules.Debtor
{
    [CommandRule("UpdateDebtor")]
    class UpdateDebtorCommandRule : CommandRule
    {
        public override string Description
        {
            get { return String.Format("Обновить данные должника"); }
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
            // Any integer without a matching case is refused through the default branch.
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
