/*
 * Permission rule marked with the Command name DeleteUser. It accepts only levels that cast to
 * MeetingPhase.DraftLegacy, whether given one level or a list.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using App.Messages;
using App.Resources;

namespace App.Permissions
{
    [Command("DeleteUser")]
    class DeleteUserOperation : CommandBase
    {
        public override string ErrorMessage
        {
            // string.Format receives no arguments, so the table text must not include format
            // items.
            get { return  string.Format(StringTable.localization61); }
        }

        public override string HelpText
        {
            get { return base.HelpText; }
        }

        public override bool IsValid(int userAccessLevel) {
            // Open is rejected here, unlike in CreateUserOperation.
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
            // Passes if any level casts to DraftLegacy. A list that casts to Open only fails.
            return userAccessLevels
                .Select(i => (MeetingPhase)i)
                .ToList()
                .Contains(MeetingPhase.DraftLegacy);
        }
    }
}
