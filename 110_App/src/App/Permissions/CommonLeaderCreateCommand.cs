/*
 * Permission check registered as CommonLeaderCreateCommand that allows only the DraftLegacy and
 * Open meeting phases.
 */
using amod.rsks.seed;
using App.Messages;

namespace App.Permissions
{
    [Command("CommonLeaderCreateCommand")]
    class CommonLeaderCreateCommand : CommandBase
    {
        public override string ErrorMessage
        {
            get
            {
                return string.Format(StringsRes.CommonLeaderCreateCommand);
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
        /// Only the single-value check is overridden, so calling IsValid with a list reaches
        /// CommandBase and throws NotSupportedException.
        /// </summary>
        public override bool IsValid(int p)
        {
            // OpenLegacy is refused here, unlike in CommonDeleteCommand, and any value outside the
            // named phases returns false.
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
