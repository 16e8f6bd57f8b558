/*
 * Lets Superuser, Leader and Empl update data on a citizen's property item. It denies None, Guest,
 * NoAccess and any level that matches no case. Only the single-level overload is overridden in
 * this class.
 */
using GARTARO.Domain;
using GARTARO.UserPermission.CommandRuleBase;
using System;

namespace GARTARO.UserPermission.CommandRules.PersonalItem
{
    [CommandRule("UpdatePersonalItem")]
    class UpdatePersonalItemCommandRule : CommandRule
    {
        public override string Description
        {
            get { return String.Format("Обновить данные об объекте имущества гражданина"); }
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
            // Values outside the named roles pass the cast unchecked and end in the default false.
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
