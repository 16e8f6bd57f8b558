using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using Newtonsoft.Json;
using OBVEVO.Domain.CreditorMeetings.Initiator;
using OBVEVO.Domain.Declension;
using App.Core;
using App.Data4;
using App.Forms2;
using App.Resources;
using AppointmentSync;
using Analysis.Dialogs;
using BankCards;
using CreditorRegistry;
using DataAccess;
using DataSync;
using PersonalPropertyReports;

namespace Reports2
{
    /// <summary>
    /// Builds the report item groups for the creditors' meetings notice. There are two sources: a
    /// procedure and debtor row pair, or a PersonalPropertyContext.
    /// </summary>
    class ProtocolBuilder
    {
        /// <summary>
        /// This constant is not read here. The no-vote label comes from StringTable.bhz().
        /// </summary>
        private const string NoVotingText = "По данному вопросу голосование не проводилось";

        public static ItemGroups BuildReport(ManagerProcedureDataSet.ManagerProcedureRow procedure, DebtorTable.DebtorRow debtor,
            DateTime? onDate = null)
        {

            ProcedureStage stage;
            // If the bulletin type cannot be read for any reason, the primary group falls back to
            // Stage0 instead of failing the report.
            try
            {
                stage = BulletinRepository.GetBulletinType(procedure.IdentifierValue9);
            }
            catch
            {
                stage = ProcedureStage.Stage0;
            }
            ItemGroups groups = new ItemGroups();

            // The primary group uses the procedure's own stage, so it can repeat the meetings of
            // one of the fixed Stage2, Stage3 or Stage4 groups below.
            groups.SetPrimaryItems(BuildItems(procedure, debtor, stage, onDate).ToArray());
            groups.SetTertiaryItems(BuildItems(procedure, debtor, ProcedureStage.Stage2, onDate).ToArray());
            groups.SetSecondaryItems(BuildItems(procedure, debtor, ProcedureStage.Stage3, onDate).ToArray());
            groups.SetReserveItems(BuildItems(procedure, debtor, ProcedureStage.Stage4, onDate).ToArray());

            return groups;
        }

        public static ItemGroups BuildReport(PersonalPropertyContext context,
            DateTime? onDate = null)
        {
            ProcedureStage stage = ProcedureStage.Stage0;
            // Without column 39 the primary group uses Stage0. The same applies when the linked
            // meeting row is not found.
            if (!context.OwnerLink.IsColumn39Null())
            {
                DataSync.t.CreditorMeetingRow meeting = context.FindPrimaryRecord(context.OwnerLink.IdentifierValue9);
                if (meeting != null)
                {
                    stage = BulletinRepository.ReadBulletinType(meeting);
                }
            }
            ItemGroups groups = new ItemGroups();

            groups.SetPrimaryItems(BuildItems(context, stage, onDate).ToArray());
            groups.SetTertiaryItems(BuildItems(context, ProcedureStage.Stage2, onDate).ToArray());
            groups.SetSecondaryItems(BuildItems(context, ProcedureStage.Stage3, onDate).ToArray());
            groups.SetReserveItems(BuildItems(context, ProcedureStage.Stage4, onDate).ToArray());

            return groups;
        }

        private static List<ItemDetails> BuildItems(ManagerProcedureDataSet.ManagerProcedureRow procedure, DebtorTable.DebtorRow debtor,
            ProcedureStage stage,
            DateTime? onDate = null)
        {

            // Keeps meetings with flag b or h set, ordered by B, so items come out in date order.
            var meetings = BulletinRepository.FetchByTypeWithLog(procedure.IdentifierValue4, stage).A.AsEnumerable().Where(m => (m.b || m.h)).OrderBy(m => m.B);
            List<ItemDetails> items = new List<ItemDetails>();
            string debtorName = debtor.B;
            Guid procedureTypeId = Guid.Empty;
            // procedureTypeId stays Guid.Empty when procedure.av() is true, and the ownership type
            // is then looked up for the empty id.
            if (!procedure.av())
            {
                procedureTypeId = procedure.a;
            }
            RecordHelper.OwnershipType2 kind = RecordHelper.FindAssetType(procedureTypeId, null);

            string managerName = string.Empty;
            string debtorGenitive = string.Empty;
            string role = string.Empty;
            // Only kinds E, e and F decline the debtor's name into the genitive. All other kinds
            // use the name as stored.
            if (kind == RecordHelper.OwnershipType2.E || kind == RecordHelper.OwnershipType2.e || kind == RecordHelper.OwnershipType2.F)
            {
                var declensions = FioDeclensionFormatter.DeclineFioInfo(debtor, null, null);
                debtorGenitive = DeclensionExtensions.DeclineFullName(declensions, OBVEVO.Domain.Declension.Padezh.Genitive);
            }
            else
            {
                debtorGenitive = debtorName;
            }
            foreach (var meeting in meetings)
            {
                ItemStatusHelper helper = new ItemStatusHelper(meeting.A);
                // Meetings dated after onDate are left out. Only dates are compared, so a meeting
                // at any time on onDate itself is kept.
                if (onDate != null)
                {
                    if (helper.K().Date > ((DateTime)onDate).Date)
                        continue;
                }
                string firstDateText = string.Empty;
                if (helper.h() != null)
                {
                    // DateTime.Parse uses the current culture. The text is then written with the
                    // StringTable.ci() format under the invariant culture, so the result does not
                    // depend on the machine's culture.
                    DateTime firstDate = DateTime.Parse(helper.h());
                    firstDateText = firstDate.ToString(StringTable.ci(), System.Globalization.CultureInfo.InvariantCulture);
                }
                string secondDateText = string.Empty;
                if (helper.H() != null)
                {
                    DateTime secondDate = DateTime.Parse(helper.H());
                    secondDateText = secondDate.ToString(StringTable.ci(), System.Globalization.CultureInfo.InvariantCulture);
                }
                string meetingDateText = string.Empty;
                // The meeting date is cut to its date part by a round trip through the short-date
                // string in the current culture before formatting.
                DateTime zdDate = DateTime.Parse(helper.K().ToShortDateString());
                {
                    meetingDateText = zdDate.ToString(StringTable.ci(), System.Globalization.CultureInfo.InvariantCulture);
                }

                string initiatorText = string.Empty;
                if (!string.IsNullOrEmpty(helper.F()))
                {
                    // The initiator field holds a JSON array of initiators. A null or empty array
                    // leaves initiatorText empty, and no prefix is added.
                    var initiator = JsonConvert.DeserializeObject<MeetingInitiator[]>(helper.F());
                    if (initiator != null && initiator.Any())
                        initiatorText = StringTable.bhY() + string.Join(StringTable.LocalText487(), initiator.Select(entry =>
                        {
                            switch (entry.InitiatorType)
                            {
                                case InitiatorType.Manager:
                                    // Both the manager's name and the role are looked up at most
                                    // once per report call. They are reused for later initiators
                                    // and later meetings, because they are declared outside the
                                    // loop.
                                    if (string.IsNullOrEmpty(managerName))
                                    {
                                        // Only the first manager row of the procedure is used. If
                                        // there is none, the name stays empty and is looked up
                                        // again on the next Manager initiator.
                                        ManagerDataSet.ManagerRow manager = DebtorRepository2.B(procedure.A).A.FirstOrDefault();
                                        if (manager != null)
                                        {
                                            DeclensionFIOInfo managerDeclension = FioDeclension.Decline(manager);
                                            managerName = DeclensionExtensions.DeclineFullName(managerDeclension, Padezh.Genitive);
                                        }
                                    }
                                    if (string.IsNullOrEmpty(role))
                                    {
                                        // Kinds not listed here leave role empty, and string.Join
                                        // then yields an empty leading segment.
                                        switch (kind)
                                        {
                                            case RecordHelper.OwnershipType2.E:
                                            case RecordHelper.OwnershipType2.e:
                                            case RecordHelper.OwnershipType2.F:
                                                role = StringTable.avj();
                                                break;
                                            case RecordHelper.OwnershipType2.C:
                                            case RecordHelper.OwnershipType2.A:
                                                role = StringTable.avI();
                                                break;
                                            case RecordHelper.OwnershipType2.D:
                                            case RecordHelper.OwnershipType2.B:
                                                role = StringTable.avi();
                                                break;
                                            case RecordHelper.OwnershipType2.Secondary:
                                            case RecordHelper.OwnershipType2.b:
                                            case RecordHelper.OwnershipType2.Primary:
                                            case RecordHelper.OwnershipType2.d:
                                                role = StringTable.avJ();
                                                break;
                                        }
                                    }
                                    return string.Join(StringTable.d(), role, debtorGenitive, managerName);

                                case InitiatorType.CommCreditors:
                                    return StringTable.dUO();

                                case InitiatorType.CreditorPerson:
                                    // The name is declined as female unless Sex is true. A null
                                    // Sex counts as female because GetValueOrDefault returns
                                    // false.
                                    return TitleDeclensionFormatter.A(entry.LastName, entry.FirstName, entry.MiddleName,
                                        Padezh.Genitive, !entry.Sex.GetValueOrDefault());

                                case InitiatorType.CreditorCompany:
                                    // A company is shown by its short name when it has one,
                                    // otherwise by its full name.
                                    if (!String.IsNullOrEmpty(entry.ShortName))
                                        return entry.ShortName;
                                    return entry.FullName;

                                // Unknown initiator types give null, which string.Join writes as
                                // an empty entry between separators.
                                default:
                                    return null;
                            }
                        }));
                }

                // An item is hidden for every stage except Stage0, and also whenever meeting.M is
                // true.
                bool hidden = false;
                if (stage != ProcedureStage.Stage0)
                {
                    hidden = true;
                }
                if (meeting.M == true)
                {
                    hidden = true;
                }
                // Only kinds E and C at Stage0 or Stage1 get the full set of fields: meeting date
                // text, origin, participant count, votes and flag L. Other items get the shorter
                // set.
                if ((kind == RecordHelper.OwnershipType2.E || kind == RecordHelper.OwnershipType2.C) && (stage == ProcedureStage.Stage0 || stage == ProcedureStage.Stage1))
                {
                    ItemDetails details = new ItemDetails();
                    details.SetIsAvailable(helper.P());
                    details.SetCategory(debtorGenitive);
                    details.SetSize(helper.K().Date.ToShortDateString());
                    details.SetName(firstDateText);
                    details.SetSku(secondDateText);
                    details.SetBrand(helper.j());
                    details.SetColor(helper.g());
                    details.SetMaterial(meetingDateText);
                    // Here the origin comes from the helper using procedure fields. The context
                    // overload uses CountParticipants instead.
                    details.SetOrigin(helper.A(procedure.IdentifierValue4, procedure.A, procedure.a, procedure.B));
                    int participantCount = helper.S();
                    details.SetBarcode(participantCount.ToString());
                    decimal votes = helper.B(procedure.IdentifierValue4);
                    details.SetModel(votes.ToString());
                    details.SetIsFeatured(meeting.h);
                    details.SetIsDiscounted(meeting.L);
                    details.SetItems(GetAgendaResults(meeting).ToArray());
                    details.SetOptions(GetIncludedAgendaResults(meeting).ToArray());
                    details.SetVersion(initiatorText);
                    details.SetIsLocked(helper.e());
                    details.SetIsHidden(hidden);
                    items.Add(details);
                }
                else
                {
                    ItemDetails details = new ItemDetails();
                    details.SetIsAvailable(helper.P());
                    details.SetCategory(debtorGenitive);
                    details.SetSize(helper.K().Date.ToShortDateString());
                    details.SetName(firstDateText);
                    details.SetSku(secondDateText);
                    details.SetBrand(helper.j());
                    details.SetColor(helper.g());
                    details.SetIsFeatured(meeting.h);
                    details.SetItems(GetAgendaResults(meeting).ToArray());
                    details.SetOptions(GetIncludedAgendaResults(meeting).ToArray());
                    details.SetVersion(initiatorText);
                    details.SetIsLocked(helper.e());
                    details.SetIsHidden(hidden);

                    ItemDetails item = details;
                    // Summary, remarks and reference date are filled only for Stage3 items. Empty
                    // or null values become empty strings.
                    if (stage == ProcedureStage.Stage3)
                    {
                        item.SetSummary(String.IsNullOrEmpty(helper.akqs()) ? string.Empty : helper.akqs());
                        item.SetRemarks(String.IsNullOrEmpty(helper.i()) ? string.Empty : helper.i());
                        // Convert.ToDateTime uses the current culture to parse the stored text.
                        item.SetReference(helper.J() != null ? Convert.ToDateTime(helper.J()).ToShortDateString() : string.Empty);
                    }
                    items.Add(item);
                }
            }
            return items;
        }

        /// <summary>
        /// Does the same work as the procedure overload, but reads from the context. It builds the
        /// full set of fields only for kind E at Stage0.
        /// </summary>
        private static List<ItemDetails> BuildItems(PersonalPropertyContext context, ProcedureStage stage,
            DateTime? onDate = null)
        {
            var meetings = context.GetRecordsByType(stage).Where(m => (m.b || m.h)).OrderBy(m => m.B);
            List<ItemDetails> items = new List<ItemDetails>();
            string debtorName = context.PortfolioLink.B;
            string role = string.Empty;
            string debtorGenitive = string.Empty;
            // The connection is opened only to decline the debtor's name and is closed before the
            // meeting loop runs.
            using (IDbConnection connection = GARTARO.DBHelpers.DbConnectionUtils.GetAndOpenConnectionByConfig())
            {
                // The debtor's name is declined into the genitive only when IsRestrictedOccupancy
                // is true.
                debtorGenitive = context.IsRestrictedOccupancy ? DeclensionExtensions.DeclineFullName(FioDeclensionFormatter.DeclineFioInfo(context.PortfolioLink,
                                        null,
                                        connection),
                                Padezh.Genitive) : debtorName;
            }
            string managerName = string.Empty;
            foreach (var meeting in meetings)
            {
                ItemStatusHelper helper = new ItemStatusHelper(meeting);
                if (onDate != null)
                {
                    if (helper.K().Date > ((DateTime)onDate).Date)
                        continue;
                }
                string firstDateText = string.Empty;
                if (helper.h() != null)
                {
                    DateTime firstDate = DateTime.Parse(helper.h());
                    firstDateText = firstDate.ToString(StringTable.ci(), System.Globalization.CultureInfo.InvariantCulture);
                }
                string secondDateText = string.Empty;
                if (helper.H() != null)
                {
                    DateTime secondDate = DateTime.Parse(helper.H());
                    secondDateText = secondDate.ToString(StringTable.ci(), System.Globalization.CultureInfo.InvariantCulture);
                }
                string meetingDateText = string.Empty;
                DateTime zdDate = DateTime.Parse(helper.K().ToShortDateString());
                {
                    meetingDateText = zdDate.ToString(StringTable.ci(), System.Globalization.CultureInfo.InvariantCulture);
                }

                string initiatorText = string.Empty;
                if (!string.IsNullOrEmpty(helper.F()))
                {
                    var initiator = JsonConvert.DeserializeObject<MeetingInitiator[]>(helper.F());
                    if (initiator != null && initiator.Any())
                        initiatorText = StringTable.bhY() + string.Join(StringTable.LocalText487(), initiator.Select(entry =>
                        {
                            switch (entry.InitiatorType)
                            {
                                case InitiatorType.Manager:
                                    if (string.IsNullOrEmpty(managerName))
                                    {
                                        // A separate connection is opened for the manager's name
                                        // and is closed right after. A missing AccountLink leaves
                                        // managerName null, so it is looked up again each time.
                                        using (IDbConnection managerConnection = GARTARO.DBHelpers.DbConnectionUtils.GetAndOpenConnectionByConfig())
                                        {
                                            ManagerDataSet.ManagerRow manager = context.AccountLink;
                                            managerName = manager == null
                                                ? null
                                                : DeclensionExtensions.DeclineFullName(FioDeclension.Decline(manager, managerConnection),
                                                    Padezh.Genitive);
                                        }
                                    }
                                    if (string.IsNullOrEmpty(role))
                                    {
                                        switch (context.Occupancy)
                                        {
                                            case RecordHelper.OwnershipType2.Secondary:
                                            case RecordHelper.OwnershipType2.b:
                                            case RecordHelper.OwnershipType2.Primary:
                                            case RecordHelper.OwnershipType2.d:
                                                role = StringTable.avJ();
                                                break;
                                            case RecordHelper.OwnershipType2.C:
                                            case RecordHelper.OwnershipType2.A:
                                                role = StringTable.avI();
                                                break;
                                            case RecordHelper.OwnershipType2.D:
                                            case RecordHelper.OwnershipType2.B:
                                                role = StringTable.avi();
                                                break;
                                            case RecordHelper.OwnershipType2.E:
                                            case RecordHelper.OwnershipType2.e:
                                            case RecordHelper.OwnershipType2.F:
                                                role = StringTable.avj();
                                                break;
                                        }
                                    }
                                    return string.Join(StringTable.d(), role, debtorGenitive, managerName);

                                case InitiatorType.CommCreditors:
                                    return StringTable.dUO();

                                case InitiatorType.CreditorPerson:
                                    return TitleDeclensionFormatter.A(entry.LastName, entry.FirstName, entry.MiddleName,
                                        Padezh.Genitive, !entry.Sex.GetValueOrDefault());

                                case InitiatorType.CreditorCompany:
                                    if (!String.IsNullOrEmpty(entry.ShortName))
                                        return entry.ShortName;
                                    return entry.FullName;

                                default:
                                    return null;
                            }
                        }));
                }

                bool hidden = false;
                if (stage != ProcedureStage.Stage0)
                {
                    hidden = true;
                }
                if (meeting.M == true)
                {
                    hidden = true;
                }
                if (context.Occupancy == RecordHelper.OwnershipType2.E && stage == ProcedureStage.Stage0)
                {
                    ItemDetails details = new ItemDetails();
                    details.SetIsAvailable(helper.P());
                    details.SetCategory(debtorGenitive);
                    details.SetSize(helper.K().Date.ToShortDateString());
                    details.SetName(firstDateText);
                    details.SetSku(secondDateText);
                    details.SetBrand(helper.j());
                    details.SetColor(helper.g());
                    details.SetMaterial(meetingDateText);
                    // Participant count and votes come from the earliest qualifying meeting in the
                    // context, not from this meeting. Every item therefore shows the same numbers.
                    details.SetOrigin(CountParticipants(context).ToString());
                    int participantCount = helper.S();
                    details.SetBarcode(participantCount.ToString());
                    details.SetModel(GetTotalVotes(context).ToString());
                    details.SetIsFeatured(meeting.h);
                    details.SetIsDiscounted(meeting.L);
                    details.SetItems(GetMeetingAgendaResults(meeting).ToArray());
                    details.SetOptions(GetMeetingIncludedAgendaResults(meeting).ToArray());
                    details.SetVersion(initiatorText);
                    details.SetIsLocked(helper.e());
                    details.SetIsHidden(hidden);
                    items.Add(details);
                }
                else
                {
                    ItemDetails details = new ItemDetails();
                    details.SetIsAvailable(helper.P());
                    details.SetCategory(debtorGenitive);
                    details.SetSize(helper.K().Date.ToShortDateString());
                    details.SetName(firstDateText);
                    details.SetSku(secondDateText);
                    details.SetBrand(helper.j());
                    details.SetColor(helper.g());
                    details.SetIsFeatured(meeting.h);
                    details.SetItems(GetMeetingAgendaResults(meeting).ToArray());
                    details.SetOptions(GetMeetingIncludedAgendaResults(meeting).ToArray());
                    details.SetVersion(initiatorText);
                    details.SetIsLocked(helper.e());
                    details.SetIsHidden(hidden);

                    ItemDetails item = details;
                    if (stage == ProcedureStage.Stage3)
                    {
                        item.SetSummary(String.IsNullOrEmpty(helper.akqs()) ? string.Empty : helper.akqs());
                        item.SetRemarks(String.IsNullOrEmpty(helper.i()) ? string.Empty : helper.i());
                        item.SetReference(helper.J() != null ? Convert.ToDateTime(helper.J()).ToShortDateString() : string.Empty);
                    }
                    items.Add(item);
                }
            }
            return items;
        }

        public static int CountParticipants(PersonalPropertyContext context)
        {
            int count = 0;
            // Default debtors look at Stage1 meetings and all others at Stage0. A meeting
            // qualifies if flag b is set, or if both h and L are set.
            ProcedureStage stage = DebtorRepository.IsDefaultDebtor(context.PortfolioLink) ? ProcedureStage.Stage1 : ProcedureStage.Stage0;
            var meetings = context.Records.A.Where(m => m.H == (int)stage && (m.b || (m.h && m.L)));
            if (meetings.Count() == 0)
            {
                return count;
            }
            // Only meetings on the earliest date in the set are looked at. Of those, the first one
            // not dated after now is taken. Example: with meetings at 10:00 and 14:00 on the same
            // earliest day, the 10:00 one is used if it comes first in Records.
            DateTime firstDate = meetings.Min(m => m.B);
            meetings = meetings.Where(m => m.B == firstDate);
            DataSync.t.CreditorMeetingRow found = null;
            foreach (var meeting in meetings)
            {
                DateTime meetingDate = meeting.B;
                // The date part is compared with the full current time, so a meeting dated today
                // always passes.
                if (meetingDate.Date <= DateTime.Now)
                {
                    found = meeting;
                    break;
                }
            }
            if (found == null)
            {
                return count;
            }
            ItemStatusHelper helper = new ItemStatusHelper(found);
            // Stage2 and Stage3 meetings give a count of zero, even when found.
            if (helper.o() != ProcedureStage.Stage2 && helper.o() != ProcedureStage.Stage3)
            {
                count = helper.x().Count(p => p.Registred);
            }
            return count;
        }

        public static decimal GetTotalVotes(PersonalPropertyContext context)
        {
            ProcedureStage stage = DebtorRepository.IsDefaultDebtor(context.PortfolioLink) ? ProcedureStage.Stage1 : ProcedureStage.Stage0;
            var meetings = context.Records.A.Where(m => m.H == (int)stage && (m.b || (m.h && m.L)));
            // An empty set returns 0 instead of calling Min, which would throw on an empty
            // sequence.
            if (meetings.Count() == 0)
            {
                return 0m;
            }
            DateTime firstDate = meetings.Min(m => m.B);
            meetings = meetings.Where(m => m.B == firstDate);
            DataSync.t.CreditorMeetingRow found = null;
            // This loop does not break, unlike the one in CountParticipants. When several meetings
            // share the earliest date, the last one that passes is used, so the two counts can
            // come from different meetings.
            foreach (var meeting in meetings)
            {
                DateTime meetingDate = meeting.B;
                if (meetingDate.Date <= DateTime.Now)
                {
                    found = meeting;
                }
            }
            if (found == null)
            {
                return 0m;
            }
            return CalculateVotes(found, context);
        }

        /// <summary>
        /// Sums the voting claims of one meeting as stored in its JSON body (meetingRow.C) and
        /// returns only the registered part. Creditors and claim groups with CanVote false add
        /// nothing. A null NotDeposit or Deposit part is skipped, so one present part still counts.
        /// Example: a registered creditor with NotDeposit 100 and Deposit 50 adds 150, and an
        /// unregistered one adds only to totalSum.
        /// </summary>
        public static decimal CalculateVotes(DataSync.t.CreditorMeetingRow meetingRow, PersonalPropertyContext context)
        {
            decimal registeredSum = 0m;
            decimal totalSum = 0m;
            decimal registeredNotDepositSum = 0m;
            var meeting = JsonConvert.DeserializeObject<OBVEVO.Domain.CreditorMeetings.Meeting>(meetingRow.C);
            var members = meeting.Members;
            var meetingDate = meeting.MeetingDate;
            // Registry rows are filtered once, before the loops, to the ids returned for codes 3
            // and 4. These match the D == 3 and d == 4 link filters used inside the loops.
            Guid[] creditorIds = context.GetRecordIdsByCode(3, 4).ToArray();
            CreditorRegistryDataSet.CreditorRegistryRow[] shares = context.Statements.a.Where(s => creditorIds.Contains(s.CreditorId)).ToArray();

            foreach (var member in members.Creditors)
            {
                try
                {
                    if (!member.CanVote || member.ClaimSum == null)
                        continue;
                    if (member.ClaimSum.NotDeposit != null)
                    {
                        var sum = member.ClaimSum.NotDeposit.GetValueOrDefault();
                        totalSum += sum;
                        if (member.IsRegistred)
                        {
                            registeredNotDepositSum += sum;
                            registeredSum += sum;
                        }
                    }
                    if (member.ClaimSum.Deposit != null)
                    {
                        var sum = member.ClaimSum.Deposit.GetValueOrDefault();
                        totalSum += sum;
                        if (member.IsRegistred)
                        {
                            registeredSum += sum;
                        }
                    }
                    // Registry shares are added only for a registered creditor with a claim and no
                    // joint claim.
                    if (!member.IsRegistred || (member.ClaimSum.NotDeposit ?? 0) + (member.ClaimSum.Deposit ?? 0) == 0 || member.JointClaimId != null)
                        continue;
                    if (member.Id != null)
                    {
                        CreditorRegistryDataSet.CreditorRow[] links = context.Statements.A.Where(r => r.D == 3 && r.d == 4 && r.a == member.Id).ToArray();
                        for (int linkIndex = 0; linkIndex < links.Count(); linkIndex++)
                        {
                            for (int shareIndex = 0; shareIndex < shares.Count(); shareIndex++)
                            {
                                // A share counts when it is active but not IsActive3, or when it
                                // is IsActive3 but was created after the meeting date. The same
                                // share can be added once for every matching link row, so
                                // duplicate links raise the sum.
                                if (shares[shareIndex].IsActive && !shares[shareIndex].IsActive3 ||
                                    shares[shareIndex].IsActive3 && shares[shareIndex].Created > meetingDate)
                                {
                                    if (shares[shareIndex].CreditorId.Equals(links[linkIndex].A))
                                    {
                                        registeredSum += shares[shareIndex].Fee2;
                                    }
                                }
                            }
                        }
                    }
                }
                catch (Exception ex)
                {
                    // Any failure while reading a creditor is rethrown with a fixed message and
                    // the original as inner exception. The whole sum is lost rather than skipping
                    // that creditor.
                    throw new Exception(StringTable.bhy(), ex);
                }
            }

            foreach (var group in meeting.ClaimGroup)
            {
                try
                {
                    if (!group.CanVote)
                        continue;
                    if (group.ClaimSum.NotDeposit != null)
                    {
                        var sum = group.ClaimSum.NotDeposit.GetValueOrDefault();
                        totalSum += sum;
                        if (group.IsRegistred)
                        {
                            registeredNotDepositSum += sum;
                            registeredSum += sum;
                        }
                    }
                    if (group.ClaimSum.Deposit != null)
                    {
                        var sum = group.ClaimSum.Deposit.GetValueOrDefault();
                        totalSum += sum;
                        if (group.IsRegistred)
                        {
                            registeredSum += sum;
                        }
                    }
                    // Only the first co-creditor id of a registered group is looked up in the
                    // registry. Other ids in CoCreditorIds add nothing beyond the group's own
                    // claim sum.
                    if (group.IsRegistred && group.CoCreditorIds != null && group.CoCreditorIds.Any())
                    {
                        Guid coCreditorId = group.CoCreditorIds.First();
                        CreditorRegistryDataSet.CreditorRow[] links = context.Statements.A.Where(r => r.D == 3 && r.d == 4 && r.a == coCreditorId).ToArray();
                        for (int linkIndex = 0; linkIndex < links.Count(); linkIndex++)
                        {
                            for (int shareIndex = 0; shareIndex < shares.Count(); shareIndex++)
                            {
                                // This test differs from the creditor loop. Any share that is not
                                // IsActive3 counts here, whatever its IsActive value.
                                if (!shares[shareIndex].IsActive3 ||
                                    shares[shareIndex].IsActive3 && shares[shareIndex].Created > meetingDate)
                                {
                                    if (shares[shareIndex].CreditorId.Equals(links[linkIndex].A))
                                    {
                                        registeredSum += shares[shareIndex].Fee2;
                                    }
                                }
                            }
                        }
                    }
                }
                catch (Exception ex)
                {
                    // Same wrapping for claim groups, with its own message so the two loops can be
                    // told apart.
                    throw new Exception(StringTable.bhZ(), ex);
                }
            }
            return registeredSum;
        }

        /// <summary>
        /// This takes the meeting's A field. GetMeetingAgendaResults passes the row itself, for the
        /// context-based overload.
        /// </summary>
        private static List<CodeEntry> GetAgendaResults(DataSync.t.CreditorMeetingRow meeting)
        {
            List<CodeEntry> results = new List<CodeEntry>();
            ItemStatusHelper helper = new ItemStatusHelper(meeting.A);
            // Each agenda line is shown as its number, a separator and the question title. The
            // decision text is shown only when the question is not marked as held without a vote
            // and its set-marker equals StringTable.bbg(). Otherwise the fixed no-vote text is
            // shown.
            if (helper.u().Count > 0)
            {
                foreach (var question in helper.u())
                {
                    CodeEntry entry = new CodeEntry
                    {
                        Code = question.номерВсписке + StringTable.aCW() + question.названиеВопроса,
                        Label = !question.вопросБезГолосования && question.вопросБезГолосованияУстановлен == StringTable.bbg() ? question.принятоеРешение : StringTable.bhz()
                    };
                    CodeEntry result = entry;
                    results.Add(result);
                }
            }
            return results;
        }

        private static List<CodeEntry> GetMeetingAgendaResults(DataSync.t.CreditorMeetingRow meeting)
        {
            List<CodeEntry> results = new List<CodeEntry>();
            ItemStatusHelper helper = new ItemStatusHelper(meeting);
            if (helper.u().Count > 0)
            {
                foreach (var question in helper.u())
                {
                    CodeEntry entry = new CodeEntry
                    {
                        Code = question.номерВсписке + StringTable.aCW() + question.названиеВопроса,
                        Label = !question.вопросБезГолосования && question.вопросБезГолосованияУстановлен == StringTable.bbg() ? question.принятоеРешение : StringTable.bhz()
                    };
                    CodeEntry result = entry;
                    results.Add(result);
                }
            }
            return results;
        }

        /// <summary>
        /// Lists only the questions flagged as included in the agenda, taken from V() instead of
        /// u(). These use a simpler rule: the no-vote text when the question was held without a
        /// vote, otherwise the decision.
        /// </summary>
        private static List<CodeEntry> GetIncludedAgendaResults(DataSync.t.CreditorMeetingRow meeting)
        {
            List<CodeEntry> results = new List<CodeEntry>();
            ItemStatusHelper helper = new ItemStatusHelper(meeting.A);
            if (helper.V().Count > 0)
            {
                foreach (var question in helper.V().Where(q => q.включенВповестку))
                {
                    CodeEntry entry = new CodeEntry
                    {
                        Code = question.номерВсписке + StringTable.aCW() + question.названиеВопроса,
                        Label = question.вопросБезГолосования ? StringTable.bhz() : question.принятоеРешение
                    };
                    CodeEntry result = entry;
                    results.Add(result);
                }
            }
            return results;
        }

        private static List<CodeEntry> GetMeetingIncludedAgendaResults(DataSync.t.CreditorMeetingRow meeting)
        {
            List<CodeEntry> results = new List<CodeEntry>();
            ItemStatusHelper helper = new ItemStatusHelper(meeting);
            if (helper.V().Count > 0)
            {
                foreach (var question in helper.V().Where(q => q.включенВповестку))
                {
                    CodeEntry entry = new CodeEntry
                    {
                        Code = question.номерВсписке + StringTable.aCW() + question.названиеВопроса,
                        Label = question.вопросБезГолосования ? StringTable.bhz() : question.принятоеРешение
                    };
                    CodeEntry result = entry;
                    results.Add(result);
                }
            }
            return results;
        }
    }
}
