/*
 * Permission check registered as NewAction. A single phase passes when it is DraftLegacy or Open.
 */
using amod.rsks.seed;
using gartaro.mod.seed2;
using System.Collections.Generic;
using System.Linq;
using App.Messages;

namespace App.Permissions
{
    [Command("NewAction")]
    class NewAction : CommandBase
    {
        public override string ErrorMessage
        {
            get
            {
                return string.Format(StringsRes.NewAction);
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
            // OpenLegacy, the Draft and Closed phases, and undefined values all return false.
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
            // The list rule is narrower than the single-value one: only DraftLegacy passes, so a
            // list holding just Open gives false although IsValid of Open is true.
            var baseRoles = p.Select(n => (MeetingPhase)n).ToList();
            return baseRoles.Contains(MeetingPhase.DraftLegacy);
        }
    }
}
