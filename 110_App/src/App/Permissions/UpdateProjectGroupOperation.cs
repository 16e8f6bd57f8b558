/*
 * Permission rule marked with the Command name UpdateProjectGroup. It overrides only the
 * single-level check, accepting MeetingPhase.DraftLegacy and MeetingPhase.Open.
 */
using App.Messages;
using App.Resources;

namespace App.Permissions
{
    [Command("UpdateProjectGroup")]
    class UpdateProjectGroupOperation : CommandBase
    {
        public override string ErrorMessage
        {
            // No arguments are given, so the table text must contain no format items.
            get { return string.Format(StringTable.localization58); }
        }

        public override string HelpText
        {
            get { return base.HelpText; }
        }

        public override bool IsValid(int userAccessLevel) {
            // Draft, OpenLegacy, Closed, ClosedLegacy and unknown integers all return false.
            switch ((MeetingPhase)userAccessLevel)
            {
                case MeetingPhase.DraftLegacy: return true;
                case MeetingPhase.Open: return true;
                case MeetingPhase.Draft: return false;
                case MeetingPhase.OpenLegacy: return false;
                case MeetingPhase.Closed: return false;
                case MeetingPhase.ClosedLegacy: return false;
                default: return false;
            }
        }

    }
}
