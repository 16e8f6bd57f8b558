/*
 * Lets Superuser, Leader and Empl print envelopes from a request packet. It refuses None, Guest,
 * NoAccess and any level not named in the switch. Only the single-level check is defined in this
 * class.
 */
using GARTARO.Domain;
using GARTARO.UserPermission.CommandRuleBase;
using System;

namespace GARTARO.UserPermission.CommandRules.PacketRequest
{
    [CommandRule("PrintEnvelopes")]
    class PrintEnvelopesCommandRule : CommandRule
    {
        public override string Description
        {
            get { return String.Format("Печать конвертов из пакета запросов"); }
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
            // The cast performs no range check, so an unknown level reaches default and the action
            // is denied.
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
