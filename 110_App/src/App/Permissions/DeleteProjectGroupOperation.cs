/*
 * Permission rule marked with the Command name DeleteProjectGroup. It accepts only levels that
 * cast to MeetingPhase.DraftLegacy, for a single level or a list.
 */
using System.Collections.Generic;
using System.Linq;
using App.Messages;
using App.Resources;

namespace App.Permissions
{
    [Command("DeleteProjectGroup")]
    class DeleteProjectGroupOperation : CommandBase
    {
        public override string ErrorMessage
        {
            // No format arguments are passed, so the table text must contain no format items.
            get { return string.Format(StringTable.localization56); }
        }

        public override string HelpText
        {
            get { return base.HelpText; }
        }

        public override bool IsValid(int userAccessLevel) {
            // Only DraftLegacy returns true; all other members and unknown integers return false.
            switch ((MeetingPhase)userAccessLevel)
            {
                case MeetingPhase.DraftLegacy: return true;
                case MeetingPhase.Draft: return false;
                case MeetingPhase.Open: return false;
                case MeetingPhase.OpenLegacy: return false;
                case MeetingPhase.Closed: return false;
                case MeetingPhase.ClosedLegacy: return false;
                default: return false;
            }
        }

        public override bool IsValid(IList<int> userAccessLevels)
        {
            // True if any entry casts to DraftLegacy. An empty list returns false.
            return userAccessLevels
                .Select(i => (MeetingPhase)i)
                .ToList()
                .Contains(MeetingPhase.DraftLegacy);
        }
    }
}
