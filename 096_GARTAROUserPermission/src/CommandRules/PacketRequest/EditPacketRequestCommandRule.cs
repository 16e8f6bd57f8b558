/*
 * Lets Superuser, Leader and Empl open a request packet and refuses None, Guest, NoAccess and any
 * unlisted level. Only the single-level IsAvailable is overridden.
 */
using GARTARO.Domain;
using GARTARO.UserPermission.CommandRuleBase;
using System;

namespace GARTARO.UserPermission.CommandRules.PacketRequest
{
    [CommandRule("EditPacketRequest")]
    class EditPacketRequestCommandRule : CommandRule
    {
        public override string Description
        {
            get { return String.Format("Открыть пакет запросов"); }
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
            // Levels outside the named roles are not rejected by the cast itself, only by the
            // default branch.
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
