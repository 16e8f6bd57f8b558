/*
 * Permission check registered as NewTemplateDoc. It allows the DraftLegacy, Open and OpenLegacy
 * meeting phases.
 */
using amod.rsks.seed;
using gartaro.mod.seed2;
using System.Collections.Generic;
using System.Linq;
using App.Messages;

namespace App.Permissions
{
    [Command("NewTemplateDoc")]
    class NewTemplateDoc : CommandBase
    {
        public override string ErrorMessage
        {
            get
            {
                // string.Format with no arguments still treats the resource as a format string, so
                // a placeholder in it would throw FormatException.
                return string.Format(StringsRes.NewTemplateDoc);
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
            // Any int is cast, and values outside the named phases share the false branch with
            // Draft and the Closed phases.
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
            // True when any listed phase is one of the three allowed by the single-value check. An
            // empty list gives false.
            var baseRoles = p.Select(n => (MeetingPhase)n).ToList();
            return baseRoles.Contains(MeetingPhase.DraftLegacy) || baseRoles.Contains(MeetingPhase.OpenLegacy) || baseRoles.Contains(MeetingPhase.Open);
        }
    }
}
