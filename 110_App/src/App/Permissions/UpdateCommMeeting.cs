/*
 * Permission check registered as UpdateCommMeeting. It allows the DraftLegacy, Open and OpenLegacy
 * meeting phases.
 */
using System.Collections.Generic;
using System.Linq;
using amod.rsks.seed;
using gartaro.mod.seed2;
using App.Messages;

namespace App.Permissions
{
    [Command("UpdateCommMeeting")]
    class UpdateCommMeeting : CommandBase
    {
        public override string ErrorMessage
        {
            get
            {
                // With no format arguments, string.Format still parses the resource, so doubled
                // braces collapse and a placeholder would throw FormatException.
                return string.Format(StringsRes.UpdateCommMeeting);
            }
        }

        public override string HelpText
        {
            get
            {
                return base.HelpText;
            }
        }

        public override bool IsValid(int p)
        {
            // Draft, Closed, ClosedLegacy and any undefined int all fall to the false branch.
            switch ((MeetingPhase)p)
            {
                case MeetingPhase.DraftLegacy:
                case MeetingPhase.Open:
                case MeetingPhase.OpenLegacy:
                    return true;
                case MeetingPhase.Draft:
                case MeetingPhase.Closed:
                case MeetingPhase.ClosedLegacy:
                default:
                    return false;
            }
        }

        public override bool IsValid(IList<int> p)
        {
            // Passes when the list holds DraftLegacy, Open or OpenLegacy, the same three phases as
            // the single-value check. An empty list gives false.
            var baseRoles = p.Select(n => (MeetingPhase)n).ToList();
            return baseRoles.Contains(MeetingPhase.DraftLegacy) || baseRoles.Contains(MeetingPhase.Open) || baseRoles.Contains(MeetingPhase.OpenLegacy);
        }
    }
}
