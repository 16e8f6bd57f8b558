/*
 * Lets Superuser, Leader and Empl delete auction data and refuses None, Guest, NoAccess and
 * unknown levels. Only the single-level check is overridden. Each case returns at once, so case
 * order does not matter.
 */
using GARTARO.Domain;
using GARTARO.UserPermission.CommandRuleBase;
using System;

namespace GARTARO.UserPermission.CommandRules.PersonalItem
{
    [CommandRule("DeleteAuction")]
    class DeleteAuctionCommandRule : CommandRule
    {
        public override string Description
        {
            get { return String.Format("Удалить данные о торгах"); }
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
            // Unknown integers cast without error and are then refused by default.
            var userRole = (CommandUserRole)accessLevel;
            switch (userRole)
            {
                case CommandUserRole.None:
                    return false;
                case CommandUserRole.Superuser:
                    return true;
                case CommandUserRole.Leader:
                    return true;
                case CommandUserRole.Empl:
                    return true;
                case CommandUserRole.Guest:
                    return false;
                case CommandUserRole.NoAccess:
                    return false;
                default:
                    return false;
            }
        }
    }
}
