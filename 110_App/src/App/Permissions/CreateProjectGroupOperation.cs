/*
 * Permission rule marked with the Command name CreateNewProjectGroup. It accepts only a level that
 * casts to MeetingPhase.DraftLegacy, both for a single level and for a list of levels.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using App.Messages;
using App.Resources;

namespace App.Permissions
{
    [Command("CreateNewProjectGroup")]
    class CreateProjectGroupOperation : CommandBase
    {
        public override string ErrorMessage
        {
            // string.Format is called with no arguments, so the table text must not contain format
            // items.
            get { return string.Format(StringTable.localization55); }
        }

        public override string HelpText
        {
            get { return base.HelpText; }
        }

        public override bool IsValid(int userAccessLevel) {
            // Every member other than DraftLegacy, and every unknown integer, is rejected.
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
            // True if at least one of the levels casts to DraftLegacy. An empty list gives false.
            return userAccessLevels
                .Select(i => (MeetingPhase)i)
                .ToList()
                .Contains(MeetingPhase.DraftLegacy);
        }
    }
}
