/*
 * Lets Superuser, Leader and Empl print a request packet and refuses None, Guest, NoAccess and
 * unlisted levels. Only the single-level IsAvailable is overridden here.
 */
using GARTARO.Domain;
using GARTARO.UserPermission.CommandRuleBase;
using System;

namespace GARTARO.UserPermission.CommandRules.PacketRequest
{
    [CommandRule("PrintPacketRequest")]
    class PrintPacketRequestCommandRule : CommandRule
    {
        public override string Description
        {
            // The caption is passed through String.Format with no arguments and no braces, so it
            // comes back unchanged.
            get { return String.Format("Печать пакета запросово"); }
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
            // Integers that name no role fall through to default and return false.
            var userRole = (CommandUserRole)accessLevel;
            switch (userRole)
            {
                case CommandUserRole.None:              return false;
                case CommandUserRole.Superuser:         return true;
                case CommandUserRole.Leader:            return true;
                case CommandUserRole.Empl:              return true;
                case CommandUserRole.Guest:             return false;
                case CommandUserRole.NoAccess:          return false;
                default:                                return false;
            }
        }
    }
}
