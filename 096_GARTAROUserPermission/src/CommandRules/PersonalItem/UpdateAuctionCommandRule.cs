/*
 * Lets Superuser, Leader and Empl change auction data and refuses None, Guest, NoAccess and
 * unlisted levels. Only the single-level check is overridden. Case order is irrelevant because
 * every branch returns.
 */
using GARTARO.Domain;
using GARTARO.UserPermission.CommandRuleBase;
using System;

namespace GARTARO.UserPermission.CommandRules.PersonalItem
{
    [CommandRule("UpdateAuction")]
    class UpdateAuctionCommandRule : CommandRule
    {
        public override string Description
        {
            get { return String.Format("Изменить данные о торгах"); }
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
            // An integer without a named role still casts and is refused by the default branch.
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
