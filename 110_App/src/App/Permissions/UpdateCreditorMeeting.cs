/*
 * Permission check registered as UpdateCreditorMeeting. Only the DraftLegacy and Open meeting
 * phases pass.
 */
using System.Collections.Generic;
using System.Linq;
using amod.rsem.seed;
using App.Messages;

namespace App.Permissions
{
    [Command("UpdateCreditorMeeting")]
    class UpdateCreditorMeeting : CommandBase
    {
        public override string ErrorMessage
        {
            get
            {
                // string.Format with no arguments still parses the resource, so a placeholder in
                // it would throw FormatException.
                return string.Format(StringsRes.UpdateCreditorMeeting);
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
            // OpenLegacy is refused here together with the Draft and Closed phases, and undefined
            // values return false.
            switch ((MeetingPhase)p)
            {
                case MeetingPhase.DraftLegacy:
                case MeetingPhase.Open:
                    return true;
                case MeetingPhase.Draft:
                case MeetingPhase.OpenLegacy:
                case MeetingPhase.Closed:
                case MeetingPhase.ClosedLegacy:
                default:
                    return false;
            }
        }

        public override bool IsValid(IList<int> p)
        {
            // Matches the single-value rule by passing when any listed phase is DraftLegacy or
            // Open. An empty list gives false.
            var userRoles = p.Select(i => (MeetingPhase)i).ToList();
            return userRoles.Contains(MeetingPhase.DraftLegacy) || userRoles.Contains(MeetingPhase.Open);
        }
    }
}
