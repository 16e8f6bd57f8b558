/*
 * Lets Superuser, Leader and Empl delete a citizen's property item. It refuses None, Guest,
 * NoAccess and any level outside the named roles. Only the single-level IsAvailable is overridden
 * in this class.
 */
using GARTARO.Domain;
using GARTARO.UserPermission.CommandRuleBase;
using System;

namespace GARTARO.UserPermission.CommandRules.PersonalItem
{
    [CommandRule("DeletePersonalItem")]
    class DeletePersonalItemCommandRule : CommandRule
    {
        public override string Description
        {
            get { return String.Format("Удалить объект имущества гражданина"); }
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
            // The cast does not validate, so only the default branch protects against unknown
            // levels, and it returns false.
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
