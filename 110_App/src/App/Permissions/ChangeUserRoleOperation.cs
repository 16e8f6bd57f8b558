/*
 * Permission rule that accepts an access level only when it casts to MeetingPhase.DraftLegacy or
 * MeetingPhase.Open. The class carries the Command name ChangeUserRole. UserRoleChecker asks a
 * registered command to judge either one level or a user's full list of levels.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using App.Messages;
using App.Resources;

namespace App.Permissions
{
    [Command("ChangeUserRole")]
    class ChangeUserRoleOperation : CommandBase
    {
        public override string ErrorMessage
        {
            // With no arguments passed, the table text must not contain format items, or
            // string.Format throws a FormatException.
            get { return string.Format(StringTable.localization62); }
        }

        public override string HelpText
        {
            get { return base.HelpText; }
        }

        public override bool IsValid(int userAccessLevel) {
            // Integers that match no MeetingPhase member fall through to default and are rejected.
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

        public override bool IsValid(IList<int> userAccessLevels)
        {
            // Passes if any one level qualifies. For example, a list that casts to Draft and Open
            // passes because of Open.
            var values = userAccessLevels
                .Select(i => (MeetingPhase)i)
                .ToList();
            return values.Contains(MeetingPhase.DraftLegacy)
                || values.Contains(MeetingPhase.Open);
        }
    }
}
