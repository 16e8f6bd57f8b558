/*
 * Decides who may view an available procedure and is the most permissive rule among these files.
 * Guest is admitted here along with Superuser, Leader and Empl. Only None, NoAccess and unlisted
 * levels are refused, and only the single-level overload is overridden.
 */
using GARTARO.Domain;
using GARTARO.UserPermission.CommandRuleBase;
using System;

namespace GARTARO.UserPermission.CommandRules.ManagerProcedure
{
    /// <summary>
    /// Класс-комманда проверки доступности действия с командой .. Показать доступную процедуру
    /// </summary>
    [CommandRule("ShowAvailableManagerProcedure")]
    class ShowAvailableManagerProcedureCommandRule : CommandRule
    {
        public override string Description
        {
            get { return String.Format("Показать доступную процедуру"); }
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
            // Any integer outside the named roles survives the cast and is refused by the default
            // branch.
            var userRole = (CommandUserRole)accessLevel;
            switch (userRole)
            {
                case CommandUserRole.None:      return false;
                case CommandUserRole.Superuser: return true;
                case CommandUserRole.Leader:    return true;
                case CommandUserRole.Empl:      return true;
                case CommandUserRole.Guest:     return true;
                case CommandUserRole.NoAccess:  return false;
                default:                        return false;
            }
        }
    }
}
