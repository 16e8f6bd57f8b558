/*
 * Decides who may schedule a new auction, allowing Superuser, Leader and Empl and refusing None,
 * Guest, NoAccess and unknown levels. Only the single-level check is overridden. Each case returns
 * directly, so the order of cases has no effect on the result.
 */
using GARTARO.Domain;
using GARTARO.UserPermission.CommandRuleBase;
using System;

namespace GARTARO.UserPermission.CommandRules.PersonalItem
{
    /// <summary>
    /// Класс-комманда проверки доступности действия с командой "3. Назначить новые торги"
    /// </summary>
    [CommandRule("CreateNewAuction")]
    class CreateNewAuctionCommandRule : CommandRule
    {
        public override string Description
        {
            get { return String.Format("Назначить новые торги"); }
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
            // Casting does not reject unknown integers, and those values are handled by the
            // default branch, which refuses them.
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
