/*
 * Decides, for each command name, which meeting phases permit that command. Each class is bound to
 * a name by its Command attribute and derives from CommandBase. It supplies refusal text read from
 * StringTable and an IsValid check that casts an integer scope code to MeetingPhase and accepts
 * only listed phases. Some classes also override the list overload of IsValid, which accepts when
 * any code in the list is an accepted phase. The classes hold no fields, so they share no state
 * and their methods can be called in any order. The accepted sets are DraftLegacy alone,
 * DraftLegacy with Open, those two plus OpenLegacy, and that trio plus Closed.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using App.Messages;
using App.Resources;

namespace App.Permissions
{
    /// <summary>
    /// Accepts UseProjectGroup only in DraftLegacy and Open. Only the single-code overload is
    /// overridden here, so a list of codes is judged by CommandBase's own list overload, not by
    /// this switch.
    /// </summary>
    [Command("UseProjectGroup")]
    class UseProjectGroup : CommandBase
    {
        /// <summary>
        /// string.Format receives the table text with no arguments, so it only applies composite
        /// formatting to it; for example, doubled braces in the text come out as single braces.
        /// </summary>
        public override string ErrorMessage() { return string.Format(StringTable.UseProjectGroup()); }
        /// <summary>
        /// Overriding only to call base leaves the help text the same as CommandBase's; the same
        /// holds in every class below.
        /// </summary>
        public override string HelpText() { return base.HelpText(); }
        public override bool IsValid(int nScopeCode)
        {
            // Casting an int to an enum never throws, even when the value matches no named member.
            // Such a code reaches default and is refused, so unknown codes read as "not permitted"
            // rather than as an error.
            switch ((MeetingPhase)nScopeCode)
            {
                case MeetingPhase.DraftLegacy:
                case MeetingPhase.Open:
                    return true;
                default:
                    return false;
            }
        }
    }

    /// <summary>
    /// Same two-phase rule as UseProjectGroup, but this class also overrides the list overload so
    /// that both ways of asking give matching answers.
    /// </summary>
    [Command("ShowManagerList")]
    class ShowManagerList : CommandBase
    {
        public override string ErrorMessage() { return string.Format(StringTable.ShowManagerList()); }
        public override string HelpText() { return base.HelpText(); }
        public override bool IsValid(int nScopeCode)
        {
            switch ((MeetingPhase)nScopeCode)
            {
                case MeetingPhase.DraftLegacy:
                case MeetingPhase.Open:
                    return true;
                default:
                    return false;
            }
        }
        /// <summary>
        /// Accepts when at least one code in the list is DraftLegacy or Open. For example, codes
        /// for Closed and Open give true through Open. An empty list gives false, and repeated
        /// codes change nothing. A null list makes Select throw ArgumentNullException.
        /// </summary>
        public override bool IsValid(IList<int> scopeCollection)
        {
            // The cast codes are collected into a List once, so both Contains calls below scan the
            // same materialized list instead of re-running the projection.
            var scopes = scopeCollection.Select(r => (MeetingPhase)r).ToList();
            return scopes.Contains(MeetingPhase.DraftLegacy) || scopes.Contains(MeetingPhase.Open);
        }
    }

    /// <summary>
    /// Narrowest rule in this set: ServiceActionTemplate is accepted only in DraftLegacy, and both
    /// overloads are overridden.
    /// </summary>
    [Command("ServiceActionTemplate")]
    class ServiceActionTemplate : CommandBase
    {
        public override string ErrorMessage() { return string.Format(StringTable.ServiceActionTemplate()); }
        public override string HelpText() { return base.HelpText(); }
        /// <summary>
        /// With a single case label, every phase other than DraftLegacy, including Open and
        /// OpenLegacy, falls to default and is refused.
        /// </summary>
        public override bool IsValid(int nScopeCode)
        {
            switch ((MeetingPhase)nScopeCode)
            {
                case MeetingPhase.DraftLegacy:
                    return true;
                default:
                    return false;
            }
        }
        public override bool IsValid(IList<int> scopeCollection)
        {
            // One-phase form of the any-match rule. Codes for Open and OpenLegacy together give
            // false, while a list holding DraftLegacy among any other codes gives true.
            return scopeCollection.Select(r => (MeetingPhase)r).ToList().Contains(MeetingPhase.DraftLegacy);
        }
    }

    /// <summary>
    /// Same DraftLegacy-only rule as ServiceActionTemplate. The two classes differ only in command
    /// name and StringTable key.
    /// </summary>
    [Command("ServiceFormTemplate")]
    class ServiceFormTemplate : CommandBase
    {
        public override string ErrorMessage() { return string.Format(StringTable.ServiceFormTemplate()); }
        public override string HelpText() { return base.HelpText(); }
        public override bool IsValid(int nScopeCode)
        {
            switch ((MeetingPhase)nScopeCode)
            {
                case MeetingPhase.DraftLegacy:
                    return true;
                default:
                    return false;
            }
        }
        /// <summary>
        /// Gives true exactly when the single-code check would accept at least one element of the
        /// list.
        /// </summary>
        public override bool IsValid(IList<int> scopeCollection)
        {
            return scopeCollection.Select(r => (MeetingPhase)r).ToList().Contains(MeetingPhase.DraftLegacy);
        }
    }

    /// <summary>
    /// Mirrors ShowManagerList: DraftLegacy and Open, with both overloads overridden.
    /// </summary>
    [Command("ShowRolesList")]
    class ShowRolesList : CommandBase
    {
        public override string ErrorMessage() { return string.Format(StringTable.ShowRolesList()); }
        public override string HelpText() { return base.HelpText(); }

        public override bool IsValid(int nScopeCode)
        {
            switch ((MeetingPhase)nScopeCode)
            {
                case MeetingPhase.DraftLegacy:
                case MeetingPhase.Open:
                    return true;
                default:
                    return false;
            }
        }
        /// <summary>
        /// Matches the single-code switch above. A list is accepted exactly when some element alone
        /// would pass IsValid(int), so the two phase sets must be edited together.
        /// </summary>
        public override bool IsValid(IList<int> scopeCollection)
        {
            var scopes = scopeCollection.Select(r => (MeetingPhase)r).ToList();
            return scopes.Contains(MeetingPhase.DraftLegacy) || scopes.Contains(MeetingPhase.Open);
        }
    }

    /// <summary>
    /// Widens the set to DraftLegacy, Open and OpenLegacy. Only the single-code overload is
    /// overridden, so list checks for CreateNewAuction go to CommandBase.
    /// </summary>
    [Command("CreateNewAuction")]
    class CreateNewAuction : CommandBase
    {
        public override string ErrorMessage() { return string.Format(StringTable.CreateNewAuction()); }
        public override string HelpText() { return base.HelpText(); }
        public override bool IsValid(int nScopeCode)
        {
            // Traced example: a DraftLegacy code hits the first case label and returns true, while
            // a Closed code matches no label and returns false.
            switch ((MeetingPhase)nScopeCode)
            {
                case MeetingPhase.DraftLegacy:
                case MeetingPhase.Open:
                case MeetingPhase.OpenLegacy:
                    return true;
                default:
                    return false;
            }
        }
    }

    /// <summary>
    /// Same three-phase rule as CreateNewAuction, applied to CreateNewPersonalItem.
    /// </summary>
    [Command("CreateNewPersonalItem")]
    class CreateNewPersonalItem : CommandBase
    {
        public override string ErrorMessage() { return string.Format(StringTable.CreateNewPersonalItem()); }
        public override string HelpText() { return base.HelpText(); }
        /// <summary>
        /// Stacked case labels with no statements between them fall through to the same return, so
        /// any one of the three phases gives true.
        /// </summary>
        public override bool IsValid(int nScopeCode)
        {
            switch ((MeetingPhase)nScopeCode)
            {
                case MeetingPhase.DraftLegacy:
                case MeetingPhase.Open:
                case MeetingPhase.OpenLegacy:
                    return true;
                default:
                    return false;
            }
        }
    }

    /// <summary>
    /// DeleteAuction uses the same three phases as the create and update auction commands, so
    /// deleting is allowed wherever creating is.
    /// </summary>
    [Command("DeleteAuction")]
    class DeleteAuction : CommandBase
    {
        public override string ErrorMessage() { return string.Format(StringTable.DeleteAuction()); }
        public override string HelpText() { return base.HelpText(); }
        public override bool IsValid(int nScopeCode)
        {
            switch ((MeetingPhase)nScopeCode)
            {
                case MeetingPhase.DraftLegacy:
                case MeetingPhase.Open:
                case MeetingPhase.OpenLegacy:
                    return true;
                default:
                    return false;
            }
        }
    }

    /// <summary>
    /// DeletePersonalItem keeps the three-phase rule shared by the personal-item create and update
    /// commands.
    /// </summary>
    [Command("DeletePersonalItem")]
    class DeletePersonalItem : CommandBase
    {
        public override string ErrorMessage() { return string.Format(StringTable.DeletePersonalItem()); }
        public override string HelpText() { return base.HelpText(); }
        public override bool IsValid(int nScopeCode)
        {
            switch ((MeetingPhase)nScopeCode)
            {
                case MeetingPhase.DraftLegacy:
                case MeetingPhase.Open:
                case MeetingPhase.OpenLegacy:
                    return true;
                default:
                    return false;
            }
        }
    }

    /// <summary>
    /// UpdateAuction: DraftLegacy, Open or OpenLegacy; Closed is refused.
    /// </summary>
    [Command("UpdateAuction")]
    class UpdateAuction : CommandBase
    {
        public override string ErrorMessage() { return string.Format(StringTable.UpdateAuction()); }
        public override string HelpText() { return base.HelpText(); }
        public override bool IsValid(int nScopeCode)
        {
            switch ((MeetingPhase)nScopeCode)
            {
                case MeetingPhase.DraftLegacy:
                case MeetingPhase.Open:
                case MeetingPhase.OpenLegacy:
                    return true;
                default:
                    return false;
            }
        }
    }

    /// <summary>
    /// UpdatePersonalItem follows the same three-phase rule as its create and delete counterparts.
    /// </summary>
    [Command("UpdatePersonalItem")]
    class UpdatePersonalItem : CommandBase
    {
        public override string ErrorMessage() { return string.Format(StringTable.UpdatePersonalItem()); }
        public override string HelpText() { return base.HelpText(); }
        public override bool IsValid(int nScopeCode)
        {
            switch ((MeetingPhase)nScopeCode)
            {
                case MeetingPhase.DraftLegacy:
                case MeetingPhase.Open:
                case MeetingPhase.OpenLegacy:
                    return true;
                default:
                    return false;
            }
        }
    }

    /// <summary>
    /// EditPacketRequest is accepted in DraftLegacy, Open and OpenLegacy.
    /// </summary>
    [Command("EditPacketRequest")]
    class EditPacketRequest : CommandBase
    {
        public override string ErrorMessage() { return string.Format(StringTable.EditPacketRequest()); }
        public override string HelpText() { return base.HelpText(); }
        public override bool IsValid(int nScopeCode)
        {
            switch ((MeetingPhase)nScopeCode)
            {
                case MeetingPhase.DraftLegacy:
                case MeetingPhase.Open:
                case MeetingPhase.OpenLegacy:
                    return true;
                default:
                    return false;
            }
        }
    }

    /// <summary>
    /// PrintEnvelopes has the same three-phase rule; output commands get no extra phases here.
    /// </summary>
    [Command("PrintEnvelopes")]
    class PrintEnvelopes : CommandBase
    {
        public override string ErrorMessage() { return string.Format(StringTable.PrintEnvelopes()); }
        public override string HelpText() { return base.HelpText(); }
        public override bool IsValid(int nScopeCode)
        {
            switch ((MeetingPhase)nScopeCode)
            {
                case MeetingPhase.DraftLegacy:
                case MeetingPhase.Open:
                case MeetingPhase.OpenLegacy:
                    return true;
                default:
                    return false;
            }
        }
    }

    /// <summary>
    /// PrintPacketRequest matches EditPacketRequest's phases, so a packet request that can be
    /// edited can also be printed.
    /// </summary>
    [Command("PrintPacketRequest")]
    class PrintPacketRequest : CommandBase
    {
        public override string ErrorMessage() { return string.Format(StringTable.PrintPacketRequest()); }
        public override string HelpText() { return base.HelpText(); }
        public override bool IsValid(int nScopeCode)
        {
            switch ((MeetingPhase)nScopeCode)
            {
                case MeetingPhase.DraftLegacy:
                case MeetingPhase.Open:
                case MeetingPhase.OpenLegacy:
                    return true;
                default:
                    return false;
            }
        }
    }

    /// <summary>
    /// CreateNewManager is DraftLegacy only, narrower than CreateNewManagerProcedure further down,
    /// which also accepts Open and OpenLegacy.
    /// </summary>
    [Command("CreateNewManager")]
    class CreateNewManager : CommandBase
    {
        public override string ErrorMessage() { return string.Format(StringTable.CreateNewManager()); }
        public override string HelpText() { return base.HelpText(); }

        /// <summary>
        /// Every code except DraftLegacy is refused, including codes that match no MeetingPhase
        /// member.
        /// </summary>
        public override bool IsValid(int nScopeCode)
        {
            switch ((MeetingPhase)nScopeCode)
            {
                case MeetingPhase.DraftLegacy:
                    return true;
                default:
                    return false;
            }
        }

        /// <summary>
        /// Any-match over the list: a list with a DraftLegacy code gives true, and an empty list
        /// gives false.
        /// </summary>
        public override bool IsValid(IList<int> scopeCollection)
        {
            return scopeCollection.Select(r => (MeetingPhase)r).ToList().Contains(MeetingPhase.DraftLegacy);
        }
    }

    /// <summary>
    /// ChangeProjectGroupOfProcedure accepts DraftLegacy and Open but refuses OpenLegacy, unlike
    /// UpdateManagerProcedure. Only the single-code overload is overridden.
    /// </summary>
    [Command("ChangeProjectGroupOfProcedure")]
    class ChangeProjectGroupOfProcedure : CommandBase
    {
        public override string ErrorMessage() { return string.Format(StringTable.ChangeProjectGroupOfProcedure()); }
        public override string HelpText() { return base.HelpText(); }
        public override bool IsValid(int nScopeCode)
        {
            switch ((MeetingPhase)nScopeCode)
            {
                case MeetingPhase.DraftLegacy:
                case MeetingPhase.Open:
                    return true;
                default:
                    return false;
            }
        }
    }

    /// <summary>
    /// CreateNewManagerProcedure accepts the three-phase set and overrides both overloads with
    /// matching sets.
    /// </summary>
    [Command("CreateNewManagerProcedure")]
    class CreateNewManagerProcedure : CommandBase
    {
        public override string ErrorMessage() { return string.Format(StringTable.CreateNewManagerProcedure()); }
        public override string HelpText() { return base.HelpText(); }

        public override bool IsValid(int nScopeCode)
        {
            switch ((MeetingPhase)nScopeCode)
            {
                case MeetingPhase.DraftLegacy:
                case MeetingPhase.Open:
                case MeetingPhase.OpenLegacy:
                    return true;
                default:
                    return false;
            }
        }

        /// <summary>
        /// True when any listed code is DraftLegacy, Open or OpenLegacy. For example, a list
        /// holding only a Closed code gives false.
        /// </summary>
        public override bool IsValid(IList<int> scopeCollection)
        {
            // Materializing once matters more here: the three Contains calls each scan the list,
            // so a list with no accepted code is walked three times.
            var scopes = scopeCollection.Select(r => (MeetingPhase)r).ToList();
            return scopes.Contains(MeetingPhase.DraftLegacy) || scopes.Contains(MeetingPhase.Open) || scopes.Contains(MeetingPhase.OpenLegacy);
        }
    }

    /// <summary>
    /// DeleteManagerProcedure refuses OpenLegacy, so it is narrower than the create and update
    /// procedure commands next to it.
    /// </summary>
    [Command("DeleteManagerProcedure")]
    class DeleteManagerProcedure : CommandBase
    {
        public override string ErrorMessage() { return string.Format(StringTable.DeleteManagerProcedure()); }
        public override string HelpText() { return base.HelpText(); }

        public override bool IsValid(int nScopeCode)
        {
            switch ((MeetingPhase)nScopeCode)
            {
                case MeetingPhase.DraftLegacy:
                case MeetingPhase.Open:
                    return true;
                default:
                    return false;
            }
        }
    }

    /// <summary>
    /// ShowAvailableManagerProcedure is the only class in this set whose switch accepts Closed.
    /// </summary>
    [Command("ShowAvailableManagerProcedure")]
    class ShowAvailableManagerProcedure : CommandBase
    {
        public override string ErrorMessage() { return string.Format(StringTable.ShowAvailableManagerProcedure()); }
        public override string HelpText() { return base.HelpText(); }
        public override bool IsValid(int nScopeCode)
        {
            switch ((MeetingPhase)nScopeCode)
            {
                case MeetingPhase.DraftLegacy:
                case MeetingPhase.Open:
                case MeetingPhase.OpenLegacy:
                // Closed joins the three other labels in the same fall-through group, so a Closed
                // code also returns true here.
                case MeetingPhase.Closed:
                    return true;
                default:
                    return false;
            }
        }
    }
    
    /// <summary>
    /// UpdateManagerProcedure: DraftLegacy, Open or OpenLegacy, with only the single-code overload
    /// overridden.
    /// </summary>
    [Command("UpdateManagerProcedure")]
    class UpdateManagerProcedure : CommandBase
    {
        public override string ErrorMessage() { return string.Format(StringTable.UpdateManagerProcedure()); }
        public override string HelpText() { return base.HelpText(); }

        public override bool IsValid(int nScopeCode)
        {
            switch ((MeetingPhase)nScopeCode)
            {
                case MeetingPhase.DraftLegacy:
                case MeetingPhase.Open:
                case MeetingPhase.OpenLegacy:
                    return true;
                default:
                    return false;
            }
        }
    }

    /// <summary>
    /// UpdateDebtor follows the same three-phase single-code rule.
    /// </summary>
    [Command("UpdateDebtor")]
    class UpdateDebtor : CommandBase
    {
        public override string ErrorMessage() { return string.Format(StringTable.UpdateDebtor()); }
        public override string HelpText() { return base.HelpText(); }
        public override bool IsValid(int nScopeCode)
        {
            switch ((MeetingPhase)nScopeCode)
            {
                case MeetingPhase.DraftLegacy:
                case MeetingPhase.Open:
                case MeetingPhase.OpenLegacy:
                    return true;
                default:
                    return false;
            }
        }
    }

    /// <summary>
    /// Start of the create-meeting commands. Each accepts DraftLegacy, Open and OpenLegacy in both
    /// overloads, and the two checks agree.
    /// </summary>
    [Command("CreateNewCommMeeting")]
    class CreateNewCommMeeting : CommandBase
    {
        public override string ErrorMessage() { return string.Format(StringTable.CreateNewCommMeeting()); }
        public override string HelpText() { return base.HelpText(); }

        public override bool IsValid(int nScopeCode)
        {
            switch ((MeetingPhase)nScopeCode)
            {
                case MeetingPhase.DraftLegacy:
                case MeetingPhase.Open:
                case MeetingPhase.OpenLegacy:
                    return true;
                default:
                    return false;
            }
        }
        /// <summary>
        /// Any of the three phases in the list is enough. For example, codes for Closed and
        /// OpenLegacy give true through OpenLegacy.
        /// </summary>
        public override bool IsValid(IList<int> scopeCollection)
        {
            var scopes = scopeCollection.Select(r => (MeetingPhase)r).ToList();
            return scopes.Contains(MeetingPhase.DraftLegacy) || scopes.Contains(MeetingPhase.Open) || scopes.Contains(MeetingPhase.OpenLegacy);
        }
    }

    /// <summary>
    /// CreateNewCreditorMeeting has the same rule and both overloads as CreateNewCommMeeting.
    /// </summary>
    [Command("CreateNewCreditorMeeting")]
    class CreateNewCreditorMeeting : CommandBase
    {
        public override string ErrorMessage() { return string.Format(StringTable.CreateNewCreditorMeeting()); }
        public override string HelpText() { return base.HelpText(); }

        public override bool IsValid(int nScopeCode)
        {
            switch ((MeetingPhase)nScopeCode)
            {
                case MeetingPhase.DraftLegacy:
                case MeetingPhase.Open:
                case MeetingPhase.OpenLegacy:
                    return true;
                default:
                    return false;
            }
        }
        /// <summary>
        /// List check kept in step with the switch above: same three phases, any-match.
        /// </summary>
        public override bool IsValid(IList<int> scopeCollection)
        {
            var scopes = scopeCollection.Select(r => (MeetingPhase)r).ToList();
            return scopes.Contains(MeetingPhase.DraftLegacy) || scopes.Contains(MeetingPhase.Open) || scopes.Contains(MeetingPhase.OpenLegacy);
        }
    }

    /// <summary>
    /// CreateNewDeveloperMeeting repeats the create-meeting rule.
    /// </summary>
    [Command("CreateNewDeveloperMeeting")]
    class CreateNewDeveloperMeeting : CommandBase
    {
        public override string ErrorMessage() { return string.Format(StringTable.CreateNewDeveloperMeeting()); }
        public override string HelpText() { return base.HelpText(); }

        public override bool IsValid(int nScopeCode)
        {
            switch ((MeetingPhase)nScopeCode)
            {
                case MeetingPhase.DraftLegacy:
                case MeetingPhase.Open:
                case MeetingPhase.OpenLegacy:
                    return true;
                default:
                    return false;
            }
        }
        /// <summary>
        /// Gives true when at least one code would pass this class's single-code check.
        /// </summary>
        public override bool IsValid(IList<int> scopeCollection)
        {
            var scopes = scopeCollection.Select(r => (MeetingPhase)r).ToList();
            return scopes.Contains(MeetingPhase.DraftLegacy) || scopes.Contains(MeetingPhase.Open) || scopes.Contains(MeetingPhase.OpenLegacy);
        }
    }

    /// <summary>
    /// CreateNewWorkerMeeting completes the create-meeting group with the same three phases.
    /// </summary>
    [Command("CreateNewWorkerMeeting")]
    class CreateNewWorkerMeeting : CommandBase
    {
        public override string ErrorMessage() { return string.Format(StringTable.CreateNewWorkerMeeting()); }
        public override string HelpText() { return base.HelpText(); }

        public override bool IsValid(int nScopeCode)
        {
            switch ((MeetingPhase)nScopeCode)
            {
                case MeetingPhase.DraftLegacy:
                case MeetingPhase.Open:
                case MeetingPhase.OpenLegacy:
                    return true;
                default:
                    return false;
            }
        }
        /// <summary>
        /// Any-match over the three phases. An empty list gives false.
        /// </summary>
        public override bool IsValid(IList<int> scopeCollection)
        {
            var scopes = scopeCollection.Select(r => (MeetingPhase)r).ToList();
            return scopes.Contains(MeetingPhase.DraftLegacy) || scopes.Contains(MeetingPhase.Open) || scopes.Contains(MeetingPhase.OpenLegacy);
        }
    }

    /// <summary>
    /// The delete-meeting commands mirror the create-meeting ones, so a meeting can be deleted in
    /// every phase where it can be created.
    /// </summary>
    [Command("DeleteCommMeeting")]
    class DeleteCommMeeting : CommandBase
    {
        public override string ErrorMessage() { return string.Format(StringTable.DeleteCommMeeting()); }
        public override string HelpText() { return base.HelpText(); }

        public override bool IsValid(int nScopeCode)
        {
            switch ((MeetingPhase)nScopeCode)
            {
                case MeetingPhase.DraftLegacy:
                case MeetingPhase.Open:
                case MeetingPhase.OpenLegacy:
                    return true;
                default:
                    return false;
            }
        }
        /// <summary>
        /// Same list rule as CreateNewCommMeeting.
        /// </summary>
        public override bool IsValid(IList<int> scopeCollection)
        {
            var scopes = scopeCollection.Select(r => (MeetingPhase)r).ToList();
            return scopes.Contains(MeetingPhase.DraftLegacy) || scopes.Contains(MeetingPhase.Open) || scopes.Contains(MeetingPhase.OpenLegacy);
        }
    }

    /// <summary>
    /// DeleteCreditorMeeting: three phases, both overloads.
    /// </summary>
    [Command("DeleteCreditorMeeting")]
    class DeleteCreditorMeeting : CommandBase
    {
        public override string ErrorMessage() { return string.Format(StringTable.DeleteCreditorMeeting()); }
        public override string HelpText() { return base.HelpText(); }
        public override bool IsValid(int nScopeCode)
        {
            switch ((MeetingPhase)nScopeCode)
            {
                case MeetingPhase.DraftLegacy:
                case MeetingPhase.Open:
                case MeetingPhase.OpenLegacy:
                    return true;
                default:
                    return false;
            }
        }
        public override bool IsValid(IList<int> scopeCollection)
        {
            var scopes = scopeCollection.Select(r => (MeetingPhase)r).ToList();
            return scopes.Contains(MeetingPhase.DraftLegacy) || scopes.Contains(MeetingPhase.Open) || scopes.Contains(MeetingPhase.OpenLegacy);
        }
    }

    /// <summary>
    /// DeleteDeveloperMeeting: three phases, both overloads.
    /// </summary>
    [Command("DeleteDeveloperMeeting")]
    class DeleteDeveloperMeeting : CommandBase
    {
        public override string ErrorMessage() { return string.Format(StringTable.DeleteDeveloperMeeting()); }
        public override string HelpText() { return base.HelpText(); }
        public override bool IsValid(int nScopeCode)
        {
            switch ((MeetingPhase)nScopeCode)
            {
                case MeetingPhase.DraftLegacy:
                case MeetingPhase.Open:
                case MeetingPhase.OpenLegacy:
                    return true;
                default:
                    return false;
            }
        }
        public override bool IsValid(IList<int> scopeCollection)
        {
            var scopes = scopeCollection.Select(r => (MeetingPhase)r).ToList();
            return scopes.Contains(MeetingPhase.DraftLegacy) || scopes.Contains(MeetingPhase.Open) || scopes.Contains(MeetingPhase.OpenLegacy);
        }
    }

    /// <summary>
    /// The Command attribute carries the name DeleteWorkerMeeting, while the class and its
    /// StringTable key are named DeleteCreditorMeetingAlt. Renaming either one leaves the other
    /// unchanged.
    /// </summary>
    [Command("DeleteWorkerMeeting")]
    class DeleteCreditorMeetingAlt : CommandBase
    {
        /// <summary>
        /// The refusal text comes from the DeleteCreditorMeetingAlt entry, not from a
        /// DeleteWorkerMeeting entry.
        /// </summary>
        public override string ErrorMessage() { return string.Format(StringTable.DeleteCreditorMeetingAlt()); }
        public override string HelpText() { return base.HelpText(); }
        public override bool IsValid(int nScopeCode)
        {
            switch ((MeetingPhase)nScopeCode)
            {
                case MeetingPhase.DraftLegacy:
                case MeetingPhase.Open:
                case MeetingPhase.OpenLegacy:
                    return true;
                default:
                    return false;
            }
        }
        /// <summary>
        /// Same three-phase any-match rule as the other delete-meeting commands.
        /// </summary>
        public override bool IsValid(IList<int> scopeCollection)
        {
            var scopes = scopeCollection.Select(r => (MeetingPhase)r).ToList();
            return scopes.Contains(MeetingPhase.DraftLegacy) || scopes.Contains(MeetingPhase.Open) || scopes.Contains(MeetingPhase.OpenLegacy);
        }
    }
}
