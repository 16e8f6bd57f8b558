/*
 * Lets Superuser, Leader and Empl register a new property item of a citizen. It denies None,
 * Guest, NoAccess and any unlisted access level. Only the single-level overload is overridden in
 * this class.
 */
using GARTARO.Domain;
using GARTARO.UserPermission.CommandRuleBase;
using System;

namespace GARTARO.UserPermission.CommandRules.PersonalItem
{
    [CommandRule("CreateNewPersonalItem")]
    class CreateNewPersonalItemCommandRule : CommandRule
    {
        public override string Description
        {
            get { return String.Format("Зарегистрировать новый объект имущества гражданина"); }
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
            // A level with no matching case, such as a negative number, reaches default and
            // returns false.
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
