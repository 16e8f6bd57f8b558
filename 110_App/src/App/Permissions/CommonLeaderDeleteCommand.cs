/*
 * Permission check registered as CommonLeaderDeleteCommand; a phase passes only when it is
 * DraftLegacy or Open.
 */
using amod.rsks.seed;
using App.Messages;

namespace App.Permissions
{
    [Command("CommonLeaderDeleteCommand")]
    class CommonLeaderDeleteCommand : CommandBase
    {
        public override string ErrorMessage
        {
            get
            {
                return string.Format(StringsRes.CommonLeaderDeleteCommand);
            }
        }

        public override string HelpText
        {
            get
            {
                return base.HelpText;
            }
        }

        /// <summary>
        /// No list overload is defined, so IsValid with a list falls to CommandBase and throws
        /// NotSupportedException.
        /// </summary>
        public override bool IsValid(int p)
        {
            // Draft, OpenLegacy, Closed, ClosedLegacy and any undefined int cast to MeetingPhase
            // all return false.
            switch ((MeetingPhase)p)
            {
                case MeetingPhase.DraftLegacy:
                case MeetingPhase.Open:
                    return true;
                case MeetingPhase.Draft:
                case MeetingPhase.OpenLegacy:
                case MeetingPhase.Closed:
                case MeetingPhase.ClosedLegacy:
                    return false;
                default:
                    return false;
            }
        }
    }
}
