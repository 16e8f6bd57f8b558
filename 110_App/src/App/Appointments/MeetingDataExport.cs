/*
 * Turns procedure, debtor, contact and claim-registry data into JSON strings for creditor-meeting
 * screens, and writes a few values back to storage. Public Get...Json methods load typed dataset
 * rows through repository classes, map them into meeting domain objects with the private Parse...
 * helpers and ToMemberAddress, and serialize them with Newtonsoft.Json. Member lists are built in
 * passes over registry rows, then other rows, then building rows. Within one list the Add...
 * helpers skip contacts whose Id is already present, so the order of the passes decides which
 * entry is kept; separate lists are later deduplicated by Id or merged with summed amounts. Claim
 * amounts come from CalculateClaimSum, CalculateGroupClaimSum and CalculateBuildingClaimSum, which
 * return null when nothing qualifies, and HasAmount and HasVotingAmount turn those sums into
 * include and CanVote decisions.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using AmaCore;
using App.Core2;
using App.Data4;
using App.Resources;
using AppointmentSync;
using CreditorRegistry;
using DataAccess;
using DataSync;
using Newtonsoft.Json;
using PersonalPropertyReports;
using Reporting2;

namespace App.Appointments
{
    public static class MeetingDataExport
    {
        /// <summary>
        /// Logger named after this class through log4net; in this class it is used only by the
        /// catch block of GetDebtorFamilyJson, which records the exception here before returning a
        /// fallback string.
        /// </summary>
        private static log4net.ILog errorLog = log4net.LogManager.GetLogger(typeof(MeetingDataExport));

        /// <summary>
        /// Progress messages throughout the class go through this logger, and all of them are
        /// written with WarnFormat, so they appear at warning level.
        /// </summary>
        private static log4net.ILog log = LogFactory.A();

        /// <summary>
        /// Shared, publicly writable settings: only GetShortMeetingsJson, GetTypedAddressesJson,
        /// GetProcedureAgendasJson and GetMeetingsByIdJson pass them to the serializer, so dates
        /// from those methods follow this format string and the invariant culture, while every
        /// other method uses Newtonsoft defaults. Changing a property here changes the output of
        /// those four methods for every caller in the process.
        /// </summary>
        public static JsonSerializerSettings JsonSettings = new JsonSerializerSettings
        {
            DateFormatString = StringTable.Bky(),
            Culture = CultureInfo.InvariantCulture
        };

        #region Meetings

        /// <summary>
        /// Lists the meetings returned for meetingId and procedureType as ShortMeeting objects and,
        /// for meeting stages, marks the one matching the current first-agenda meeting.
        /// </summary>
        public static string GetShortMeetingsJson(Guid meetingId, ProcedureStage procedureType)
        {
            log.WarnFormat("MeetingDataExport.GetShortMeetingsJson() - Начало");


            List<OBVEVO.Domain.CreditorMeetings.ShortMeeting> q = new List<OBVEVO.Domain.CreditorMeetings.ShortMeeting>();

            DataSync.t.CreditorMeetingRow cm = null;
            // Only Stage0, Stage3 and Stage4 look up a current meeting; for any other stage cm
            // stays null and IsCurrent keeps its default value on every item.
            bool isMeeting = procedureType == ProcedureStage.Stage0
                             || procedureType == ProcedureStage.Stage3
                             || procedureType == ProcedureStage.Stage4;
            if (isMeeting)
            {
                // When FetchByFirstAgenda returns nothing, or its table A has no rows, cm stays
                // null and no item is marked current.
                var currentMeeting = BulletinRepository.FetchByFirstAgenda(meetingId, procedureType);
                if (currentMeeting != null)
                {
                    cm = currentMeeting.A.FirstOrDefault();
                }
            }
            // Each row from FetchByTypeWithLog becomes one ShortMeeting, in the order the rows
            // come back; with no rows the result serializes as an empty JSON array.
            foreach (DataSync.t.CreditorMeetingRow row in BulletinRepository.FetchByTypeWithLog(meetingId, procedureType).A.Rows)
            {
                OBVEVO.Domain.CreditorMeetings.ShortMeeting sm = new OBVEVO.Domain.CreditorMeetings.ShortMeeting
                {
                    Id = row.A,
                    MeetingDate = row.B,
                    IsAbsentee = row.J,
                    IsRepeated = row.l
                };

                if (isMeeting && cm != null)
                {
                    // Matching is by the B value, the same value copied into MeetingDate, not by
                    // Id, so if two rows share the current row's B both are marked current.
                    sm.IsCurrent = cm.B == row.B;
                }

                // Only Stage4 needs the building name, so only that stage pays for deserializing
                // the meeting JSON in column C; a meeting without MeetingBuilding leaves
                // BuildingName null through the null-conditional access.
                if (procedureType == ProcedureStage.Stage4)
                {
                    var mt = JsonConvert.DeserializeObject<OBVEVO.Domain.CreditorMeetings.Meeting>(row.C);
                    sm.BuildingName = mt.MeetingBuilding?.Name;
                }

                q.Add(sm);
            }

            log.WarnFormat("MeetingDataExport.GetShortMeetingsJson() - Попытка сериализации коллекции записей с датами проведения собрания.");
            log.WarnFormat("MeetingDataExport.GetShortMeetingsJson() - Окончание");

            // Serialized with JsonSettings so MeetingDate uses the shared date format and
            // invariant culture.
            return JsonConvert.SerializeObject(q, JsonSettings);
        }

        /// <summary>
        /// Returns one address from a stored meeting JSON, or null when no usable meeting row is
        /// found; addressType picks which address of the meeting is returned.
        /// </summary>
        public static OBVEVO.Domain.CreditorMeetings.Member.MemberAddress GetMeetingAddress(Guid procedureId, ProcedureStage procedureType, string dateTime, bool headChange, OBVEVO.Domain.CreditorMeetings.Info.MeetingAddressType addressType = OBVEVO.Domain.CreditorMeetings.Info.MeetingAddressType.MeetingAddress)
        {
            log.WarnFormat("MeetingDataExport.GetMeetingAddress() - Начало");

            // The string is parsed with the current culture before any data is read, so an
            // unparseable dateTime throws FormatException even when headChange is false and date
            // is never used.
            DateTime date = DateTime.Parse(dateTime);

            DataSync.t.MeetingTable dt = BulletinRepository.FetchByTypeWithLog(procedureId, procedureType)
                .A;

            OBVEVO.Domain.CreditorMeetings.Meeting m = null;

            // When dt.m is below 1 nothing is deserialized and the method falls through to return
            // null.
            if (dt.m >= 1)
            {
                // Without headChange only the first row is considered; if its p() is true, m stays
                // null and the result is null even when later rows could qualify.
                if (!headChange)
                {
                    DataSync.t.CreditorMeetingRow dr = dt.First();
                    if (!dr.p())
                    {
                        m = JsonConvert.DeserializeObject<OBVEVO.Domain.CreditorMeetings.Meeting>(dr.C);
                    }
                }
                else
                {
                    // With headChange the earliest row with p() false and B strictly before date
                    // is used. Example: rows with B on day 1, day 5 and day 20 and a date of day
                    // 10 leave days 1 and 5, and ordering ascending picks the day 1 row; a row
                    // exactly at date is excluded.
                    DataSync.t.CreditorMeetingRow dr = dt
                    .Where(p => p.p() == false && p.B < date)
                    .OrderBy(p => p.B)
                    .FirstOrDefault();

                    if (dr != null)
                    {
                        m = JsonConvert.DeserializeObject<OBVEVO.Domain.CreditorMeetings.Meeting>(dr.C);
                    }
                }

                if (m != null)
                {
                    log.WarnFormat("MeetingDataExport.GetMeetingAddress() - Попытка получить адрес проведения собрания");

                    // A missing ViewResult yields an empty MemberAddress rather than null, while a
                    // missing MeetingAddress or AcquaintanceAddress is returned as null; an
                    // addressType outside these three cases leaves the switch and returns null
                    // below.
                    switch (addressType)
                    {
                        case OBVEVO.Domain.CreditorMeetings.Info.MeetingAddressType.MeetingAddress:
                            return m.MeetingAddress;

                        case OBVEVO.Domain.CreditorMeetings.Info.MeetingAddressType.AcquaintanceAddress:
                            return m.AcquaintanceAddress;

                        case OBVEVO.Domain.CreditorMeetings.Info.MeetingAddressType.ViewResultAddress:

                            if (m.ViewResult == null)
                            {
                                return new OBVEVO.Domain.CreditorMeetings.Member.MemberAddress();
                            }

                            return m.ViewResult.Address;
                    }
                }
            }

            // Reached when there are no rows, no row qualified, or the address type was not
            // handled.
            log.WarnFormat("MeetingDataExport.GetMeetingAddress() - Окончание");

            return null;
        }

        #endregion Meetings


        #region VoteMAil

        /// <summary>
        /// ToVoteMembers is a lazy Select, so FirstOrDefault parses only the first contact; an
        /// empty collection serializes as the JSON literal null.
        /// </summary>
        public static string GetFirstVoteMemberJson(IEnumerable<BankContactCollection.ContactRow> collection)
        {
            var memberVotes = ToVoteMembers(collection, true, false);
            return JsonConvert.SerializeObject(memberVotes.FirstOrDefault());
        }

        /// <summary>
        /// Every member is marked IsChecked true, IsRegistred false and CanVote false by the flags
        /// passed to ToVoteMembers.
        /// </summary>
        public static string GetVoteMembersJson(IEnumerable<BankContactCollection.ContactRow> collection)
        {
            var memberVotes = ToVoteMembers(collection, true, false);
            return JsonConvert.SerializeObject(memberVotes);
        }

        /// <summary>
        /// procedureId is used here as the key of a contact row; the flags decide which member
        /// shape is serialized.
        /// </summary>
        public static string GetPersonVoteJson(Guid procedureId, bool isChecked, bool isRegistred, bool isOne, string status, bool canVote = false)
        {
            var contact = AddressRepository.LoadByKey(procedureId, null, null).A.FirstOrDefault();

            // isOne switches to the notify shape, where only status is used; otherwise the vote
            // shape uses isChecked, isRegistred and canVote and ignores status. In the notify
            // branch a missing contact serializes as null because ParseNotifyMember returns null
            // for a null row.
            if (!isOne)
            {
                return JsonConvert.SerializeObject(ParseVoteMember(contact, isChecked, isRegistred, canVote));
            }
            else
            {

                return JsonConvert.SerializeObject(ParseNotifyMember(contact, status, true));
            }
        }

        #endregion VoteMAil

        #region Notify

        /// <summary>
        /// Finds the contact that matches the first manager row of the procedure, inserting one
        /// when none exists and enough data is present, and returns it as a NotifyMember JSON.
        /// </summary>
        public static string GetNotifyMemberJson(Guid procedureId)
        {
            log.WarnFormat("MeetingDataExport.GetNotifyMemberJson() - Начало");

            ManagerDataSet.ManagerRow dr = DebtorRepository2.B(procedureId).Managers.FirstOrDefault();
            if (dr == null)
            {
                log.WarnFormat("MeetingDataExport.GetNotifyMemberJson() - Окончание");
                // A procedure with no manager row is treated as an error rather than as an empty
                // result.
                throw new Exception(StringTable.BJO());
            }

            // Lookups run in a fixed order, first by name from Column19, then by title from
            // Column16, then by title from Column36, and the first hit wins.
            BankContactCollection.ContactRow dr2 = AddressRepository.LoadContactsByName(dr.Column19).FirstOrDefault();
            if (dr2 == null)
            {
                dr2 = AddressRepository.LoadByTitle(dr.Column16).FirstOrDefault();
                if (dr2 == null)
                {
                    dr2 = AddressRepository.LoadByTitle(dr.Column36).FirstOrDefault();
                }
            }

            // A new contact is only created when Column19, Column20, Column18 and Column16 are all
            // non-empty; if any is empty the method ends with the JSON literal null.
            if (dr2 == null && !string.IsNullOrEmpty(dr.Column19) && !string.IsNullOrEmpty(dr.Column20) && !string.IsNullOrEmpty(dr.Column18) && !string.IsNullOrEmpty(dr.Column16))
            {
                BankContactCollection ic = new BankContactCollection();
                BankContactCollection.ContactRow r2 = AddressRepository.NewAddressRow(ic);
                // New contacts get the group GUID of CreditorGroup.E, and b, i, N and g are filled
                // from the manager columns 16, 19, 20 and 18.
                r2.a = RecordHelper.GetEnumGuid(RecordHelper.CreditorGroup.E);
                r2.b = dr.Column16;
                r2.i = dr.Column19;
                r2.N = dr.Column20;
                r2.g = dr.Column18;
                ic.A.A(r2);

                // After the insert the row is read back by the Column16 title, so the NotifyMember
                // is built from the stored row rather than from the in-memory one.
                AddressRepository.InsertAddresses(ic, null);
                dr2 = AddressRepository.LoadByTitle(dr.Column16).FirstOrDefault();
            }

            if (dr2 != null)
            {
                // Status comes from StringTable.BJo(), which is not the BJq value that switches
                // ParseNotifyMember to its alternate address rule.
                OBVEVO.Domain.CreditorMeetings.Member.NotifyMember nm = ParseNotifyMember(dr2, StringTable.BJo(), true);
                log.WarnFormat("MeetingDataExport.GetNotifyMemberJson() - Успешный конецЁ");
                log.WarnFormat("MeetingDataExport.GetNotifyMemberJson() - Окончание");

                return JsonConvert.SerializeObject(nm);
            }
            else
            {
                log.WarnFormat("MeetingDataExport.GetNotifyMemberJson() - Успешный конец");
                log.WarnFormat("MeetingDataExport.GetNotifyMemberJson() - Окончание");

                // SerializeObject(null) produces the text null, not an empty string, so callers
                // must handle that literal.
                return JsonConvert.SerializeObject(null);
            }
        }

        /// <summary>
        /// Returns the debtor's heirs as JSON; any exception raised inside the try is logged to
        /// errorLog and replaced by a fixed fallback string instead of propagating.
        /// </summary>
        public static string GetDebtorFamilyJson(Guid procedureId)
        {
            try
            {
                // A new repository is created on each call over the shared
                // DbConnectionManager.Connection.
                DebtorFamilyRepository my = new DebtorFamilyRepository(DbConnectionManager.Connection);
                IList<OBVEVO.Domain.DebtorFamily.DebtorFamilyModel> list = my.GetHeirsByDebtor(procedureId, null);

                // HeirMapper receives procedureId as well as the list, so the mapping is tied to
                // this procedure.
                HeirMapper mu = new HeirMapper(procedureId);
                var model = mu.ToHeirs(list);

                return JsonConvert.SerializeObject(model);
            }
            catch (Exception cu)
            {
                // The exception object is passed to the logger so its stack trace is kept with the
                // message.
                errorLog.Error(StringTable.BJp(), cu);

                return StringTable.aoq();
            }
        }

        /// <summary>
        /// Finds or creates the contact that matches the procedure's debtor and returns it as a
        /// NotifyMember JSON.
        /// </summary>
        public static string GetCreditorNotifyJson(Guid procedureId)
        {
            log.WarnFormat("MeetingDataExport.GetCreditorNotifyJson() - Начало");

            // Indexing [0] requires at least one debtor row for procedureId; an empty result
            // throws here instead of producing null.
            DebtorTable.DebtorRow di = DebtorRepository.LoadDebtorDefault(procedureId).A[0];

            // The contact is looked up by di.a and di.C with an empty owner; when missing, a
            // contact is inserted from the debtor row, linked to the procedure through
            // DeclensionRepository.InsertLink, and re-read by its new key.
            BankContactCollection.ContactRow dr = AddressRepository.FindByNameAndOwner(di.a, di.C, Guid.Empty).A.FirstOrDefault();
            if (dr == null)
            {
                Guid subjectId = AddressRepository.InsertContact(di, null);
                DeclensionRepository.InsertLink(procedureId, subjectId, null);
                dr = AddressRepository.LoadByKey(subjectId, null, null).A.FirstOrDefault();
            }

            if (dr != null)
            {
                // The BJq status makes ParseNotifyMember use its alternate address rule, which
                // picks the second set of address fields whenever any of the first set is empty.
                OBVEVO.Domain.CreditorMeetings.Member.NotifyMember nm = ParseNotifyMember(dr, StringTable.BJq(), true);
                log.WarnFormat("MeetingDataExport.GetCreditorNotifyJson() - Успешный конецЁ");
                log.WarnFormat("MeetingDataExport.GetCreditorNotifyJson() - Окончание");

                return JsonConvert.SerializeObject(nm);
            }
            else
            {
                log.WarnFormat("MeetingDataExport.GetCreditorNotifyJson() - Успешный конец");
                log.WarnFormat("MeetingDataExport.GetCreditorNotifyJson() - Окончание");

                return JsonConvert.SerializeObject(null);
            }
        }

        /// <summary>
        /// Builds a search text from debtor fields, finds or creates the matching contact and
        /// returns it as a NotifyMember JSON, or the literal null when the text stays unchanged.
        /// </summary>
        public static string GetDebtorNotifyJson(Guid procedureId)
        {
            log.WarnFormat("MeetingDataExport.GetDebtorNotifyJson() - Начало");

            DebtorTable.DebtorRow di = DebtorRepository.LoadDebtorDefault(procedureId).A.FirstOrDefault();
            if (di == null)
            {
                throw new Exception(StringTable.BJs());
            }

            // value starts as ao(); the comparison with ao() below detects that nothing was
            // appended to it.
            string value = StringTable.ao();

            if (!di.ax())
            {
                value += di.F;
            }

            // When G is 1, e and f are each appended after a d() separator unless their flags aw()
            // or ay() are set; otherwise only e is appended, with no separator.
            if (di.G == 1)
            {
                value += di.aw() ? StringTable.ao() : (StringTable.d() + di.e);
                value += di.ay() ? StringTable.ao() : (StringTable.d() + di.f);
            }
            else
            {
                value += di.aw() ? StringTable.ao() : di.e;
            }

            // No usable debtor fields means no search is made and no contact is created.
            if (value == StringTable.ao())
            {
                log.WarnFormat("MeetingDataExport.GetDebtorNotifyJson() - Успешный конец");
                log.WarnFormat("MeetingDataExport.GetDebtorNotifyJson() - Окончание");

                return JsonConvert.SerializeObject(null);
            }

            // Occurrences of rV() are replaced by d() before searching, so the search text uses
            // the same separator that was used when building value.
            BankContactCollection.ContactRow dr = AddressRepository.FindByOwnerText(value.Replace(StringTable.rV(), StringTable.d()), Guid.Empty, null).A.FirstOrDefault();
            if (dr == null)
            {
                // A missing contact is created with InsertContactByKind, then linked to the
                // procedure and re-read by its key.
                Guid subjectId = AddressRepository.InsertContactByKind(di, null);
                DeclensionRepository.InsertLink(procedureId, subjectId, null);
                dr = AddressRepository.LoadByKey(subjectId, null, null).A.FirstOrDefault();
            }

            if (dr != null)
            {
                OBVEVO.Domain.CreditorMeetings.Member.NotifyMember nm = ParseNotifyMember(dr, StringTable.BJq(), true);

                log.WarnFormat("MeetingDataExport.GetDebtorNotifyJson() - Успешный конецЁ");
                log.WarnFormat("MeetingDataExport.GetDebtorNotifyJson() - Окончание");

                return JsonConvert.SerializeObject(nm);
            }
            else
            {
                log.WarnFormat("MeetingDataExport.GetDebtorNotifyJson() - Успешный конец");
                log.WarnFormat("MeetingDataExport.GetDebtorNotifyJson() - Окончание");

                return JsonConvert.SerializeObject(null);
            }
        }

        /// <summary>
        /// Returns one of two JSON shapes: a RosreestrSearchInfo built from the debtor row, or a
        /// NotifyMember built from a linked contact, so callers must accept both.
        /// </summary>
        public static string GetRosreestrSearchJson(Guid debtorId, Guid procedureId)
        {
            log.WarnFormat("MeetingDataExport.GetRosreestrSearchJson() - Начало");

            ManagerProcedureDataSet.ManagerProcedureRow ea = ProcedureService.LoadByIdentifier(procedureId).A[0];
            DebtorTable.DebtorRow di;
            // When Column38 is null on the procedure row no linked contact is looked up at all;
            // the debtor's C value and an address joined from h, I, i and J are returned.
            if (ea.IsColumn38Null())
            {
                di = DebtorRepository.LoadDebtorDefault(debtorId).A.FirstOrDefault();
                if (di == null)
                {
                    throw new Exception(StringTable.BJs());
                }

                log.WarnFormat("MeetingDataExport.GetRosreestrSearchJson() - Успешный конец");
                log.WarnFormat("MeetingDataExport.GetRosreestrSearchJson() - Окончание");

                return JsonConvert.SerializeObject(new OBVEVO.Domain.CreditorMeetings.Info.RosreestrSearchInfo
                {
                    DebtorINN = di.C,
                    DebtorAddress = TextUtils.JoinParts(di.h, di.I, di.i, di.J, TextUtils.JoinMode.Standard)
                });
            }

            // IdentifierValue8 is the contact key that UpdateNotifyMember stores; when that
            // contact exists it is returned with status BJv().
            BankContactCollection.ContactRow ne = AddressRepository.LoadByKey(ea.IdentifierValue8, null, null).A.FirstOrDefault();
            if (ne != null)
            {
                OBVEVO.Domain.CreditorMeetings.Member.NotifyMember nm = ParseNotifyMember(ne, StringTable.BJv(), true);

                log.WarnFormat("MeetingDataExport.GetRosreestrSearchJson() - Успешный конец");
                log.WarnFormat("MeetingDataExport.GetRosreestrSearchJson() - Окончание");

                return JsonConvert.SerializeObject(nm);
            }

            // A stored key whose contact no longer loads falls back to the same debtor-based
            // result as the Column38-null branch.
            di = DebtorRepository.LoadDebtorDefault(debtorId).A.FirstOrDefault();
            if (di == null)
            {
                throw new Exception(StringTable.BJs());
            }

            log.WarnFormat("MeetingDataExport.GetRosreestrSearchJson() - Успешный конец");
            log.WarnFormat("MeetingDataExport.GetRosreestrSearchJson() - Окончание");

            return JsonConvert.SerializeObject(new OBVEVO.Domain.CreditorMeetings.Info.RosreestrSearchInfo
            {
                DebtorINN = di.C,
                DebtorAddress = TextUtils.JoinParts(di.h, di.I, di.i, di.J, TextUtils.JoinMode.Standard)
            });
        }

        /// <summary>
        /// Stores the representative sent as NotifyMember JSON in c, but only while Column38 is
        /// null on the procedure row; otherwise the JSON is parsed and then ignored.
        /// </summary>
        public static void UpdateNotifyMember(Guid procedureId, string c)
        {
            log.WarnFormat("MeetingDataExport.UpdateNotifyMember() - Начало");

            ManagerProcedureDataSet mi = ProcedureService.LoadByIdentifier(procedureId);
            ManagerProcedureDataSet.ManagerProcedureRow ea = mi.A[0];
            // Deserialization happens before the Column38 check, so malformed JSON throws even
            // when nothing would be stored.
            OBVEVO.Domain.CreditorMeetings.Member.NotifyMember nm = JsonConvert.DeserializeObject<OBVEVO.Domain.CreditorMeetings.Member.NotifyMember>(c);

            if (ea.IsColumn38Null())
            {
                // An empty FullName or a missing Id ends the method quietly, without the closing
                // log lines and without any change.
                if (string.IsNullOrEmpty(nm.FullName))
                {
                    return;
                }
                if (!nm.Id.HasValue)
                {
                    return;
                }

                // The procedure row is updated and saved through UpdateBookings before the contact
                // is inserted, so if the insert throws the procedure already refers to nm.Id.
                ea.IdentifierValue8 = nm.Id.Value;
                ProcedureService.UpdateBookings(mi, null);

                BankContactCollection ic = new BankContactCollection();
                BankContactCollection.ContactRow r2 = AddressRepository.NewAddressRow(ic);
                r2.A = nm.Id.Value;
                r2.b = nm.FullName;
                r2.x = nm.ShortName;
                // The same AddressString is written to both m and g of the new contact.
                r2.m = nm.Address.AddressString;
                r2.g = nm.Address.AddressString;
                // The group GUID of the representative contact is parsed from StringTable.BJw()
                // rather than taken from the CreditorGroup enum.
                r2.a = CommonHelpers.ParseGuid(StringTable.BJw());

                ic.A.A(r2);
                log.WarnFormat("MeetingDataExport.UpdateNotifyMember() - Попытка определения представителя заявителя.");
                AddressRepository.InsertAddresses(ic, null);
                log.WarnFormat("MeetingDataExport.UpdateNotifyMember() - Представитель заявителя определен.");
            }

            log.WarnFormat("MeetingDataExport.UpdateNotifyMember() - Успешный конец");
            log.WarnFormat("MeetingDataExport.UpdateNotifyMember() - Окончание");
        }

        /// <summary>
        /// Returns the contact referenced by IdentifierValue2 as a NotifyMember JSON, or an empty
        /// string when Column05 is null on the procedure row.
        /// </summary>
        public static string GetRepresentativeVoteJson(Guid procedureId)
        {
            log.WarnFormat("MeetingDataExport.GetRepresentativeVoteJson() - Начало");

            ManagerProcedureDataSet.ManagerProcedureRow ea = ProcedureService.LoadByIdentifier(procedureId).A[0];
            // This early return yields an empty string, not the literal null that other methods
            // here return.
            if (ea.IsColumn05Null())
            {
                return string.Empty;
            }

            // Indexing [0] requires the referenced contact to exist.
            BankContactCollection.ContactRow dr = AddressRepository.LoadByKey(ea.IdentifierValue2, null, null).A[0];

            log.WarnFormat("MeetingDataExport.GetRepresentativeVoteJson() - Успешный конец");
            log.WarnFormat("MeetingDataExport.GetRepresentativeVoteJson() - Окончание");

            return JsonConvert.SerializeObject(ParseNotifyMember(dr, StringTable.abv(), true));
        }

        #endregion Notify

        #region Members

        /// <summary>
        /// Thin wrapper that serializes BuildCreditorMembers with Newtonsoft defaults.
        /// </summary>
        public static string GetCreditorMembersJson(Guid procedureId, DateTime date)
        {
            return JsonConvert.SerializeObject(BuildCreditorMembers(procedureId, date));
        }

        /// <summary>
        /// Collects voting creditors as of date from registry rows, other rows and building rows,
        /// then merges entries with the same Id into one with summed claim amounts.
        /// </summary>
        public static List<OBVEVO.Domain.CreditorMeetings.Member.CreditorMember> BuildCreditorMembers(Guid procedureId, DateTime date)
        {
            log.WarnFormat(StringTable.Bjb());

            string creditorStatus = EnumTitles.GetTitle(CreditorRole.CompetitiveCreditor);
            string buildingStatus = EnumTitles.GetTitle(CreditorRole.PartyBuilding);
            // The kind bytes pick which mapped rows LoadMappedRows returns, and the type bytes are
            // passed on to CalculateClaimSum, where they must match the D value of a creditor
            // group.
            byte firstKind = 1;
            byte secondKind = 2;
            byte registryType = 10;
            byte otherType = 3;

            // The same date is used for loading rows and for every amount calculation below.
            BankContactCollection.VoteTable firstRows = DataSetLoader2.LoadMappedRows(procedureId, date, firstKind, registryType);
            BankContactCollection.VoteTable secondRows = DataSetLoader2.LoadMappedRows(procedureId, date, secondKind, registryType);

            // One claims dataset is loaded once and shared by all passes; CalculateClaimSum writes
            // IsLocked onto its creditor rows, so later passes see those flags.
            CreditorRegistryDataSet claims = new CreditorRegistryDataSet();
            DataSetLoader2.LoadFilteredByIds(procedureId, claims, true, null);
            AmountQueries.LoadWithRestDate(claims, date, procedureId);

            List<OBVEVO.Domain.CreditorMeetings.Member.CreditorMember> registryMembers = new List<OBVEVO.Domain.CreditorMeetings.Member.CreditorMember>();
            // Kind 2 rows are added before kind 1 rows, and AddCreditorMembers skips an Id already
            // in the list, so a contact present in both keeps its kind 2 entry.
            AddCreditorMembers(secondRows, registryMembers, creditorStatus, procedureId, date, registryType, claims);
            AddCreditorMembers(firstRows, registryMembers, creditorStatus, procedureId, date, registryType, claims);

            BankContactCollection.VoteTable firstOtherRows = DataSetLoader2.LoadMappedRows(procedureId, date, firstKind, otherType);
            BankContactCollection.VoteTable secondOtherRows = DataSetLoader2.LoadMappedRows(procedureId, date, secondKind, otherType);

            List<OBVEVO.Domain.CreditorMeetings.Member.CreditorMember> otherMembers = new List<OBVEVO.Domain.CreditorMeetings.Member.CreditorMember>();
            AddCreditorMembers(secondOtherRows, otherMembers, creditorStatus, procedureId, date, otherType, claims);
            AddCreditorMembers(firstOtherRows, otherMembers, creditorStatus, procedureId, date, otherType, claims);

            // Type 100 sends CalculateClaimSum into its building branch, which uses Balance2 and
            // creditor groups with d equal to 0.
            byte buildingType = 100;
            List<OBVEVO.Domain.CreditorMeetings.Member.CreditorMember> buildingMembers = new List<OBVEVO.Domain.CreditorMeetings.Member.CreditorMember>();
            BankContactCollection.VoteTable buildingRows = DataSetLoader2.LoadDataRows(procedureId, date);
            // FillById adds to claims only after the registry and other passes, so only the
            // building pass sees what it loads.
            LedgerRepository.FillById(claims, procedureId);
            AddCreditorMembers(buildingRows, buildingMembers, buildingStatus, procedureId, date, buildingType, claims);

            List<OBVEVO.Domain.CreditorMeetings.Member.CreditorMember> allMembers = new List<OBVEVO.Domain.CreditorMeetings.Member.CreditorMember>();
            allMembers.AddRange(registryMembers);
            allMembers.AddRange(otherMembers);
            allMembers.AddRange(buildingMembers);

            // Registry and other entries for the same contact are combined here. Example: one
            // entry with NotDeposit 100 and Deposit null plus one with NotDeposit 20 and Deposit
            // 50 become a single entry with NotDeposit 120 and Deposit 50.
            List<OBVEVO.Domain.CreditorMeetings.Member.CreditorMember> result = MergeCreditorMembers(allMembers);

            log.WarnFormat(StringTable.BjC());
            log.WarnFormat(StringTable.Bjc());

            return result;
        }

        /// <summary>
        /// Returns the joint claim groups valid at date as ClaimGroup JSON.
        /// </summary>
        public static string GetClaimGroupsJson(Guid procedureId, DateTime date)
        {
            log.WarnFormat(StringTable.BjD());

            List<OBVEVO.Domain.CreditorMeetings.Claim.ClaimGroup> groups = new List<OBVEVO.Domain.CreditorMeetings.Claim.ClaimGroup>();
            CreditorRegistryDataSet claims = new CreditorRegistryDataSet();
            DataSetLoader2.LoadFilteredByIds(procedureId, claims, true, null);
            AmountQueries.LoadWithRestDate(claims, date, procedureId);

            // groups is filled in place by AddClaimGroups from the claims loaded just above.
            AddClaimGroups(groups, date, claims, procedureId);

            log.WarnFormat(StringTable.Bjd());
            log.WarnFormat(StringTable.BjE());

            return JsonConvert.SerializeObject(groups);
        }

        /// <summary>
        /// Collects notify members from the other-type rows only, first kind 2 then kind 1, using
        /// claims filtered to that type.
        /// </summary>
        public static string GetNotifyMembersJson(Guid procedureId, DateTime date)
        {
            log.WarnFormat(StringTable.Bje());

            List<OBVEVO.Domain.CreditorMeetings.Member.NotifyMember> members = new List<OBVEVO.Domain.CreditorMeetings.Member.NotifyMember>();
            string status = EnumTitles.GetTitle(CreditorRole.CompetitiveCreditor);
            byte firstKind = 1;
            byte secondKind = 2;
            byte otherType = 3;

            BankContactCollection.VoteTable firstRows = DataSetLoader2.LoadMappedRows(procedureId, date, firstKind, otherType);
            BankContactCollection.VoteTable secondRows = DataSetLoader2.LoadMappedRows(procedureId, date, secondKind, otherType);

            CreditorRegistryDataSet claims = new CreditorRegistryDataSet();
            // Unlike the registry loaders, LoadFilteredEntries takes otherType, so only claims of
            // type 3 reach the amount checks.
            DataSetLoader2.LoadFilteredEntries(procedureId, otherType, claims, true, null);
            AmountQueries.LoadWithRestDate(claims, date, procedureId);
            LedgerRepository.FillById(claims, procedureId);

            AddNotifyMembers(secondRows, members, status, procedureId, date, otherType, claims);
            AddNotifyMembers(firstRows, members, status, procedureId, date, otherType, claims);

            log.WarnFormat(StringTable.BjF());
            log.WarnFormat(StringTable.Bjf());

            return JsonConvert.SerializeObject(members);
        }

        /// <summary>
        /// Same three row sources as BuildCreditorMembers but in the NotifyMember shape, and
        /// without summing amounts across sources.
        /// </summary>
        public static string GetNotifyMembersWithClaimsJson(Guid procedureId, DateTime date)
        {
            log.WarnFormat(StringTable.BjG());

            string creditorStatus = EnumTitles.GetTitle(CreditorRole.CompetitiveCreditor);
            string buildingStatus = EnumTitles.GetTitle(CreditorRole.PartyBuilding);
            byte firstKind = 1;
            byte secondKind = 2;
            byte registryType = 10;
            byte otherType = 3;

            BankContactCollection.VoteTable firstRows = DataSetLoader2.LoadMappedRows(procedureId, date, firstKind, registryType);
            BankContactCollection.VoteTable secondRows = DataSetLoader2.LoadMappedRows(procedureId, date, secondKind, registryType);

            CreditorRegistryDataSet claims = new CreditorRegistryDataSet();
            DataSetLoader2.LoadFilteredByIds(procedureId, claims, true, null);
            AmountQueries.LoadWithRestDate(claims, date, procedureId);
            // FillById runs before any pass here, whereas BuildCreditorMembers runs it only before
            // the building pass.
            LedgerRepository.FillById(claims, procedureId);

            List<OBVEVO.Domain.CreditorMeetings.Member.NotifyMember> registryMembers = new List<OBVEVO.Domain.CreditorMeetings.Member.NotifyMember>();
            AddNotifyMembers(secondRows, registryMembers, creditorStatus, procedureId, date, registryType, claims);
            AddNotifyMembers(firstRows, registryMembers, creditorStatus, procedureId, date, registryType, claims);

            BankContactCollection.VoteTable firstOtherRows = DataSetLoader2.LoadMappedRows(procedureId, date, firstKind, otherType);
            BankContactCollection.VoteTable secondOtherRows = DataSetLoader2.LoadMappedRows(procedureId, date, secondKind, otherType);

            List<OBVEVO.Domain.CreditorMeetings.Member.NotifyMember> otherMembers = new List<OBVEVO.Domain.CreditorMeetings.Member.NotifyMember>();
            AddNotifyMembers(secondOtherRows, otherMembers, creditorStatus, procedureId, date, otherType, claims);
            AddNotifyMembers(firstOtherRows, otherMembers, creditorStatus, procedureId, date, otherType, claims);

            BankContactCollection.VoteTable buildingRows = DataSetLoader2.LoadDataRows(procedureId, date);
            List<OBVEVO.Domain.CreditorMeetings.Member.NotifyMember> buildingMembers = new List<OBVEVO.Domain.CreditorMeetings.Member.NotifyMember>();
            AddNotifyMembers(buildingRows, buildingMembers, buildingStatus, procedureId, date, 100, claims);

            List<OBVEVO.Domain.CreditorMeetings.Member.NotifyMember> result = new List<OBVEVO.Domain.CreditorMeetings.Member.NotifyMember>();
            result.AddRange(registryMembers);
            // Registry entries take precedence: an other or building member is added only when no
            // entry with its Id is already in result, so a contact in several sources appears
            // once, with its earliest entry.
            result.AddRange(otherMembers.Where(m => !result.Any(r => r.Id == m.Id)));
            result.AddRange(buildingMembers.Where(m => !result.Any(r => r.Id == m.Id)));

            log.WarnFormat(StringTable.Bjg());
            log.WarnFormat(StringTable.Bjf());

            return JsonConvert.SerializeObject(result);
        }

        /// <summary>
        /// Builds notify members from the active records of procedureId, creating contacts for
        /// records that need one.
        /// </summary>
        public static string GetNotifyMembersByAgendaJson(Guid procedureId, DateTime date)
        {
            log.WarnFormat(StringTable.BjH());

            List<OBVEVO.Domain.CreditorMeetings.Member.NotifyMember> members = new List<OBVEVO.Domain.CreditorMeetings.Member.NotifyMember>();
            ReportDataSet report = RecordRepository.LoadActiveById(procedureId);
            BankContactCollection contacts = new BankContactCollection();

            // This call may insert contacts and save the report, so a read of this JSON can change
            // stored data.
            AddAgendaNotifyMembers(report, contacts, members, StringTable.Bjh());

            log.WarnFormat(StringTable.BjI());
            log.WarnFormat(StringTable.Bji());

            return JsonConvert.SerializeObject(members);
        }

        /// <summary>
        /// Same flow as GetNotifyMembersByAgendaJson but producing CreditorMember objects without a
        /// ClaimSum.
        /// </summary>
        public static string GetCreditorMembersByAgendaJson(Guid procedureId, DateTime date)
        {
            log.WarnFormat(StringTable.BjJ());

            List<OBVEVO.Domain.CreditorMeetings.Member.CreditorMember> members = new List<OBVEVO.Domain.CreditorMeetings.Member.CreditorMember>();
            ReportDataSet report = RecordRepository.LoadActiveById(procedureId);
            BankContactCollection contacts = new BankContactCollection();

            AddAgendaCreditorMembers(report, contacts, members, StringTable.Bjh());

            log.WarnFormat(StringTable.Bjj());
            log.WarnFormat(StringTable.BjK());

            return JsonConvert.SerializeObject(members);
        }

        /// <summary>
        /// Combines entries with equal Id, keeping the first entry of each group and adding the
        /// amounts of the rest to it; groups keep the order of their first appearance.
        /// </summary>
        private static List<OBVEVO.Domain.CreditorMeetings.Member.CreditorMember> MergeCreditorMembers(List<OBVEVO.Domain.CreditorMeetings.Member.CreditorMember> members)
        {
            log.WarnFormat(StringTable.Bjk());

            List<OBVEVO.Domain.CreditorMeetings.Member.CreditorMember> result = new List<OBVEVO.Domain.CreditorMeetings.Member.CreditorMember>();

            // Inputs come from the six-argument ParseCreditorMember, which always sets ClaimSum,
            // so ClaimSum is not null here.
            foreach (var group in members.GroupBy(m => m.Id))
            {
                OBVEVO.Domain.CreditorMeetings.Member.CreditorMember first = group.First();

                // Missing amounts on the kept entry start at zero so the additions below produce
                // numbers; a null plus a number would stay null.
                if (!first.ClaimSum.Deposit.HasValue)
                {
                    first.ClaimSum.Deposit = 0m;
                }
                if (!first.ClaimSum.NotDeposit.HasValue)
                {
                    first.ClaimSum.NotDeposit = 0m;
                }

                // Only the amounts are combined; Status, CanVote, JointClaimId and the other
                // fields of later entries are discarded, and the kept entry's ClaimSum is changed
                // in place.
                foreach (OBVEVO.Domain.CreditorMeetings.Member.CreditorMember other in group.Skip(1))
                {
                    first.ClaimSum.Deposit = first.ClaimSum.Deposit + other.ClaimSum.Deposit.GetValueOrDefault();
                    first.ClaimSum.NotDeposit = first.ClaimSum.NotDeposit + other.ClaimSum.NotDeposit.GetValueOrDefault();
                }

                result.Add(first);
            }

            log.WarnFormat(StringTable.BjL());

            return result;
        }

        /// <summary>
        /// Maps each record loaded by LoadRecordsByCommand into a RepresentativeMember.
        /// </summary>
        public static string GetRepresentativesJson(Guid procedureId)
        {
            log.WarnFormat(StringTable.Bjl());

            // Select is lazy, so ParseRepresentativeMember runs during SerializeObject, after the
            // log lines below.
            var representatives = RecordService2.LoadRecordsByCommand(procedureId).A.Select(r => ParseRepresentativeMember(r));

            log.WarnFormat(StringTable.BjM());
            log.WarnFormat(StringTable.Bjm());

            return JsonConvert.SerializeObject(representatives);
        }

        /// <summary>
        /// Returns a single representative as JSON.
        /// </summary>
        public static string GetRepresentativeJson(Guid representativeId)
        {
            log.WarnFormat(StringTable.BjN());

            // Indexing [0] requires LoadRecords to return at least one row for representativeId.
            CreditorRegistry.F.erd representative = RecordService2.LoadRecords(representativeId).A[0];

            log.WarnFormat(StringTable.Bjn());
            log.WarnFormat(StringTable.BjO());

            return JsonConvert.SerializeObject(ParseRepresentativeMember(representative));
        }

        /// <summary>
        /// Builds the list of document templates offered for a meeting from stored document rows
        /// filtered by type, followed by fixed entries chosen by stage and procedure kind.
        /// </summary>
        public static string GetMeetingTemplatesJson(Guid procedureKindId, ProcedureStage procedureType)
        {
            log.WarnFormat(StringTable.Bjo());

            List<OBVEVO.Domain.CreditorMeetings.Document.MeetingDocumentTemplate> templates = new List<OBVEVO.Domain.CreditorMeetings.Document.MeetingDocumentTemplate>();
            int additionalType;
            int documentType;
            CreditorRegistry.q documents;

            // Stage1 has an extra first pass over document types 14 and 15 that excludes the
            // GetCreditorIds list and rows whose e is 999.
            if (procedureType == ProcedureStage.Stage1)
            {
                IList<Guid> excludedCreditorIds = GetCreditorIds();
                additionalType = 15;
                documentType = 14;
                documents = RecordLoader.LoadByPairFilter(procedureKindId, CommonHelpers.GuidFromLong(documentType));
                documents.Merge(RecordLoader.LoadByPairFilter(procedureKindId, CommonHelpers.GuidFromLong(additionalType)));

                // GroupBy on A keeps the first row for each document Id in merge order;
                // deduplication applies only within this pass, so an Id also found by the second
                // pass is listed twice.
                foreach (CreditorRegistry.q.euz row in documents.A
                    .Where(p => p.e != 999 && !excludedCreditorIds.Contains(p.A))
                    .GroupBy(p => p.A)
                    .Select(g => g.First()))
                {
                    templates.Add(new OBVEVO.Domain.CreditorMeetings.Document.MeetingDocumentTemplate { ActionId = row.b, DocumentId = row.A, DocumentName = row.C });
                }
            }

            // The second pass always runs; documentType starts at 10 and becomes 17, 16 or 14 for
            // Stage2, Stage3 and Stage4.
            additionalType = 10;
            documentType = 10;
            if (procedureType == ProcedureStage.Stage2)
            {
                documentType = 17;
            }
            if (procedureType == ProcedureStage.Stage3)
            {
                documentType = 16;
            }
            if (procedureType == ProcedureStage.Stage4)
            {
                documentType = 14;
            }

            // Only the default stage and Stage1 merge in the rows of additionalType; other stages
            // load documentType alone.
            if (procedureType == default(ProcedureStage) || procedureType == ProcedureStage.Stage1)
            {
                documents = RecordLoader.LoadByPairFilter(procedureKindId, CommonHelpers.GuidFromLong(documentType));
                documents.Merge(RecordLoader.LoadByPairFilter(procedureKindId, CommonHelpers.GuidFromLong(additionalType)));
            }
            else
            {
                documents = RecordLoader.LoadByPairFilter(procedureKindId, CommonHelpers.GuidFromLong(documentType));
            }

            // GetDebtorIds builds a new list on every call, so adding the Stage2 exclusion here
            // does not leak into later calls.
            IList<Guid> excludedIds = GetDebtorIds();
            if (procedureType == ProcedureStage.Stage2)
            {
                excludedIds.Add(CommonHelpers.GuidFromLong(10442));
            }

            // Same filtering as the Stage1 pass but with the debtor exclusion list, again keeping
            // one row per document Id.
            foreach (CreditorRegistry.q.euz row in documents.A
                .Where(p => p.e != 999 && !excludedIds.Contains(p.A))
                .GroupBy(p => p.A)
                .Select(g => g.First()))
            {
                templates.Add(new OBVEVO.Domain.CreditorMeetings.Document.MeetingDocumentTemplate { ActionId = row.b, DocumentId = row.A, DocumentName = row.C });
            }

            // The six kind GUIDs are compared with procedureKindId to choose the fixed templates
            // appended below.
            Guid primaryKind = RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Primary);
            Guid kindC = RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.C);
            Guid kindD = RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.D);
            Guid kindSmallD = RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.d);
            Guid kindSmallE = RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.e);
            Guid kindE = RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.E);

            // Stages 2 to 4 get one shared fixed template, and Stage4 adds at most one more that
            // depends on the kind through the else-if chain.
            if (procedureType == ProcedureStage.Stage2 || procedureType == ProcedureStage.Stage3 || procedureType == ProcedureStage.Stage4)
            {
                templates.Add(new OBVEVO.Domain.CreditorMeetings.Document.MeetingDocumentTemplate { ActionId = CommonHelpers.GuidFromLong(1126), DocumentId = CommonHelpers.GuidFromLong(209), DocumentName = StringTable.BjP() });

                if (procedureType == ProcedureStage.Stage4)
                {
                    if (procedureKindId == primaryKind)
                    {
                        templates.Add(new OBVEVO.Domain.CreditorMeetings.Document.MeetingDocumentTemplate { ActionId = CommonHelpers.GuidFromLong(1118), DocumentId = CommonHelpers.GuidFromLong(461), DocumentName = StringTable.Bjp() });
                    }
                    else if (procedureKindId == kindSmallD)
                    {
                        templates.Add(new OBVEVO.Domain.CreditorMeetings.Document.MeetingDocumentTemplate { ActionId = CommonHelpers.GuidFromLong(1126), DocumentId = CommonHelpers.GuidFromLong(461), DocumentName = StringTable.Bjp() });
                    }
                    else if (procedureKindId == kindD)
                    {
                        templates.Add(new OBVEVO.Domain.CreditorMeetings.Document.MeetingDocumentTemplate { ActionId = CommonHelpers.GuidFromLong(1206), DocumentId = CommonHelpers.GuidFromLong(76), DocumentName = StringTable.BjQ() });
                    }
                }
            }
            else
            {
                // Other stages check each kind with separate if statements, so one procedureKindId
                // can collect several entries from the first matching block.
                if (procedureKindId == primaryKind)
                {
                    templates.Add(new OBVEVO.Domain.CreditorMeetings.Document.MeetingDocumentTemplate { ActionId = CommonHelpers.GuidFromLong(1117), DocumentId = CommonHelpers.GuidFromLong(10170), DocumentName = StringTable.Bjq() });
                    templates.Add(new OBVEVO.Domain.CreditorMeetings.Document.MeetingDocumentTemplate { ActionId = CommonHelpers.GuidFromLong(1117), DocumentId = CommonHelpers.GuidFromLong(10296), DocumentName = StringTable.BjR() });
                    templates.Add(new OBVEVO.Domain.CreditorMeetings.Document.MeetingDocumentTemplate { ActionId = CommonHelpers.GuidFromLong(1117), DocumentId = CommonHelpers.GuidFromLong(10304), DocumentName = StringTable.Bjr() });
                    templates.Add(new OBVEVO.Domain.CreditorMeetings.Document.MeetingDocumentTemplate { ActionId = CommonHelpers.GuidFromLong(1114), DocumentId = CommonHelpers.GuidFromLong(37), DocumentName = StringTable.avE() });
                }
                if (procedureKindId == kindC)
                {
                    templates.Add(new OBVEVO.Domain.CreditorMeetings.Document.MeetingDocumentTemplate { ActionId = CommonHelpers.GuidFromLong(1013), DocumentId = CommonHelpers.GuidFromLong(37), DocumentName = StringTable.avE() });
                }
                if (procedureKindId == kindSmallD)
                {
                    templates.Add(new OBVEVO.Domain.CreditorMeetings.Document.MeetingDocumentTemplate { ActionId = CommonHelpers.GuidFromLong(1314), DocumentId = CommonHelpers.GuidFromLong(37), DocumentName = StringTable.avE() });
                }
                if (procedureKindId == kindD)
                {
                    templates.Add(new OBVEVO.Domain.CreditorMeetings.Document.MeetingDocumentTemplate { ActionId = CommonHelpers.GuidFromLong(1217), DocumentId = CommonHelpers.GuidFromLong(37), DocumentName = StringTable.avE() });
                }
                if (procedureKindId == kindE)
                {
                    templates.Add(new OBVEVO.Domain.CreditorMeetings.Document.MeetingDocumentTemplate { ActionId = CommonHelpers.GuidFromLong(1157), DocumentId = CommonHelpers.GuidFromLong(421), DocumentName = StringTable.BjS() });
                    templates.Add(new OBVEVO.Domain.CreditorMeetings.Document.MeetingDocumentTemplate { ActionId = CommonHelpers.GuidFromLong(1152), DocumentId = CommonHelpers.GuidFromLong(37), DocumentName = StringTable.avE() });
                }
                if (procedureKindId == kindSmallE)
                {
                    templates.Add(new OBVEVO.Domain.CreditorMeetings.Document.MeetingDocumentTemplate { ActionId = CommonHelpers.GuidFromLong(1169), DocumentId = CommonHelpers.GuidFromLong(37), DocumentName = StringTable.avE() });
                }
            }

            // Serialized with Newtonsoft defaults rather than JsonSettings.
            string json = JsonConvert.SerializeObject(templates);

            log.WarnFormat(StringTable.Bjs());
            log.WarnFormat(StringTable.BjT());

            return json;
        }

        /// <summary>
        /// A null sum counts as no amount; otherwise true when either amount is non-zero, treating
        /// null as zero. Example: NotDeposit 0 and Deposit null give false.
        /// </summary>
        private static bool HasAmount(OBVEVO.Domain.CreditorMeetings.Claim.ClaimSum sum)
        {
            return sum != null
                   && (sum.NotDeposit.GetValueOrDefault() != 0 || sum.Deposit.GetValueOrDefault() != 0);
        }

        /// <summary>
        /// True when some amount is non-zero, or when both amounts are null; false when both are
        /// zero or one is zero and the other null. Example: NotDeposit 0 with Deposit null gives
        /// false, while both null gives true. The sum must not be null.
        /// </summary>
        private static bool HasVotingAmount(OBVEVO.Domain.CreditorMeetings.Claim.ClaimSum sum)
        {
            bool noNotDeposit = sum.NotDeposit.GetValueOrDefault() == 0;
            bool noDeposit = sum.Deposit.GetValueOrDefault() == 0;

            return !(noNotDeposit && noDeposit) || (!sum.NotDeposit.HasValue && !sum.Deposit.HasValue);
        }

        /// <summary>
        /// Adds up the claims of one contact for one type as of date; returns null when the contact
        /// has no matching creditor group or nothing qualified, and with checkVoting it also
        /// reports claims that are excluded from voting.
        /// </summary>
        private static OBVEVO.Domain.CreditorMeetings.Claim.ClaimSum CalculateClaimSum(Guid procedureId, BankContactCollection.ContactRow contact, DateTime date, byte type, CreditorRegistryDataSet claims, bool checkVoting = false)
        {
            log.WarnFormat(StringTable.Bjt());

            List<CreditorRegistryDataSet.CreditorRow> groups;
            // Groups must belong to the contact through a and match type through D; the building
            // type 100 takes groups with d 0, other types take d 1 or 2.
            if (type == 100)
            {
                groups = claims.A.Where(r => r.a == contact.A && r.D == type && r.d == 0).ToList();
            }
            else
            {
                groups = claims.A.Where(r => r.a == contact.A && r.D == type && (r.d == 1 || r.d == 2)).ToList();
            }

            // rows is not cleared between groups, so each iteration's sums cover all groups seen
            // so far and the last assignment wins. Example: two groups with qualifying claims of
            // 100 and 50 give 100 after the first iteration and 150 after the second.
            List<CreditorRegistryDataSet.CreditorRegistryRow> rows = new List<CreditorRegistryDataSet.CreditorRegistryRow>();
            if (groups.Count == 0)
            {
                log.WarnFormat(StringTable.BjU());
                return null;
            }

            decimal? notDeposit = null;
            decimal? deposit = null;
            bool notAllVote = false;

            if (type == 100)
            {
                foreach (CreditorRegistryDataSet.CreditorRow group in groups)
                {
                    rows.AddRange(claims.a.Where(r => r.CreditorId == group.A && r.IsColumn45Null()).ToList());
                    // MarkClaimsWithMatches runs on the whole accumulated list before the filters
                    // below read the row flags.
                    AmountQueries.MarkClaimsWithMatches(rows, date, procedureId, claims);

                    List<CreditorRegistryDataSet.CreditorRegistryRow> active = rows.Where(r => r.IsActive && (r.IsApproved || r.IsOrdinalNull()) && r.Rank == 0).ToList();
                    if (active.Any())
                    {
                        // IsLocked is written onto the creditor row inside the shared claims
                        // dataset; a group is locked when it has active rows and all of them are
                        // approved, and unlocked when it has none.
                        group.IsLocked = active.Where(r => !r.IsApproved).ToList().Count == 0;
                    }
                    else
                    {
                        group.IsLocked = false;
                    }

                    if (!group.IsLocked)
                    {
                        // A locked group contributes nothing; an unlocked one sums Balance2 of
                        // priority-0 rows starting by date that are active, rank 0 and not
                        // approved.
                        List<CreditorRegistryDataSet.CreditorRegistryRow> open = rows.Where(r => r.StartDate2 <= date && r.Priority == 0 && r.IsActive && r.Rank == 0 && !r.IsApproved).ToList();
                        if (open.Any())
                        {
                            notDeposit = open.Sum(r => r.Balance2);
                        }
                    }
                }
            }
            else
            {
                foreach (CreditorRegistryDataSet.CreditorRow group in groups)
                {
                    rows.AddRange(claims.a.Where(r => r.CreditorId == group.A && r.IsColumn45Null()).ToList());

                    // Priority-2 rows feed NotDeposit from Balance3; with checkVoting, rows whose
                    // IsActive2 is set are left out of the sum and mark NotAllVote. Example: rows
                    // of 100 with IsActive2 and 40 without give NotDeposit 40 and NotAllVote true.
                    List<CreditorRegistryDataSet.CreditorRegistryRow> secured = rows.Where(r => r.StartDate2 <= date && r.Priority == 2 && r.IsActive && r.IsOrdinalNull() && r.Rank == 0).ToList();
                    if (secured.Any())
                    {
                        if (checkVoting)
                        {
                            if (secured.Where(r => r.IsActive2).Count() > 0)
                            {
                                notAllVote = true;
                            }
                            notDeposit = secured.Where(r => !r.IsActive2).Sum(r => r.Balance3);
                        }
                        else
                        {
                            notDeposit = secured.Sum(r => r.Balance3);
                        }
                    }

                    // Priority-1 rows feed Deposit, always leaving out IsForeign rows from the
                    // sum; the NotAllVote check counts IsActive2 rows whether or not they are
                    // foreign.
                    List<CreditorRegistryDataSet.CreditorRegistryRow> deposits = rows.Where(r => r.StartDate2 <= date && r.Priority == 1 && r.IsActive && r.Rank == 0).ToList();
                    if (deposits.Any())
                    {
                        if (checkVoting)
                        {
                            if (deposits.Where(r => r.IsActive2).Count() > 0)
                            {
                                notAllVote = true;
                            }
                            deposit = deposits.Where(r => !r.IsForeign && !r.IsActive2).Sum(r => r.Balance3);
                        }
                        else
                        {
                            deposit = deposits.Where(r => !r.IsForeign).Sum(r => r.Balance3);
                        }
                    }
                }
            }

            // A sum is returned whenever an amount was assigned, even a zero one, so a contact
            // whose every secured row is excluded still gets NotDeposit 0 and NotAllVote true.
            if (notDeposit.HasValue || deposit.HasValue)
            {
                log.WarnFormat(StringTable.Bju());
                return new OBVEVO.Domain.CreditorMeetings.Claim.ClaimSum { NotDeposit = notDeposit, Deposit = deposit, NotAllVote = notAllVote };
            }

            log.WarnFormat(StringTable.Bju());
            return null;
        }

        /// <summary>
        /// Computes the sum for a single claim row, used for joint claim groups; an excluded claim
        /// gives an empty ClaimSum, while a claim that yields no amount gives null.
        /// </summary>
        private static OBVEVO.Domain.CreditorMeetings.Claim.ClaimSum CalculateGroupClaimSum(CreditorRegistryDataSet.CreditorRegistryRow claim, DateTime date, bool checkVoting = false)
        {
            log.WarnFormat(StringTable.BjV());

            decimal? notDeposit = null;
            decimal? deposit = null;
            bool notAllVote = false;

            // An inactive claim, a claim with rank other than 0, or an unapproved claim with an
            // ordinal gives an empty ClaimSum, which callers then skip because it has no amount
            // and no NotAllVote.
            if (!claim.IsActive || (!claim.IsApproved && !claim.IsOrdinalNull() || claim.Rank != 0))
            {
                log.WarnFormat(StringTable.BjU());
                return new OBVEVO.Domain.CreditorMeetings.Claim.ClaimSum();
            }

            // For status 100, a ledger is loaded for SupplierId at date and Balance2 becomes
            // NotDeposit only when ledger.B.N equals 0; otherwise nothing is assigned and the
            // method returns null.
            if (claim.StatusCode == 100)
            {
                CreditorRegistryDataSet ledger = new CreditorRegistryDataSet();
                LedgerRepository.FillByGuidAndDateAlt(claim.SupplierId, date, ledger, null);
                if (ledger.B.N == 0)
                {
                    notDeposit = claim.Balance2;
                }
            }
            else if (claim.Priority == 1)
            {
                // With checkVoting, a non-foreign IsActive2 claim yields Deposit 0 with
                // NotAllVote, a non-foreign other claim yields its Balance3, and a foreign claim
                // yields nothing.
                if (checkVoting)
                {
                    if (claim.IsActive2 && !claim.IsForeign)
                    {
                        notAllVote = true;
                        deposit = 0m;
                    }
                    else if (!claim.IsForeign)
                    {
                        deposit = claim.Balance3;
                    }
                }
                else if (!claim.IsForeign)
                {
                    deposit = claim.Balance3;
                }
            }
            else if (checkVoting)
            {
                // Any other priority goes to NotDeposit, set to 0 with NotAllVote when checkVoting
                // is on and IsActive2 is set, and otherwise to Balance3.
                if (claim.IsActive2)
                {
                    notAllVote = true;
                    notDeposit = 0m;
                }
                else
                {
                    notDeposit = claim.Balance3;
                }
            }
            else
            {
                notDeposit = claim.Balance3;
            }

            // null is returned only when no branch assigned anything, such as a foreign priority-1
            // claim or a status-100 claim whose ledger check failed.
            if (notDeposit.HasValue || deposit.HasValue || notAllVote)
            {
                log.WarnFormat(StringTable.BjU());
                return new OBVEVO.Domain.CreditorMeetings.Claim.ClaimSum { NotDeposit = notDeposit, Deposit = deposit, NotAllVote = notAllVote };
            }

            log.WarnFormat(StringTable.BjU());
            return null;
        }

        /// <summary>
        /// Returns a lazy sequence; the log lines bracket only its creation, and each contact is
        /// parsed when the sequence is enumerated, with CanVote false.
        /// </summary>
        private static IEnumerable<OBVEVO.Domain.CreditorMeetings.Member.VoteMember> ToVoteMembers(IEnumerable<BankContactCollection.ContactRow> contacts, bool isChecked, bool isRegistred)
        {
            log.WarnFormat(StringTable.Bjv());

            IEnumerable<OBVEVO.Domain.CreditorMeetings.Member.VoteMember> members = contacts.Select(c => ParseVoteMember(c, isChecked, isRegistred, false));

            log.WarnFormat(StringTable.BjW());

            return members;
        }

        /// <summary>
        /// Voting checks apply only when the active kind of the procedure equals OwnershipType2.E;
        /// the procedure is loaded on every call, once per Add pass.
        /// </summary>
        private static bool IsVotingCheckRequired(Guid procedureId)
        {
            Guid kindId = ProcedureService.LoadByIdentifier(procedureId).A[0].a;
            Guid activeKind = ProcedureService.FindActiveId(kindId);
            // FindActiveId returning Guid.Empty means the procedure's own kind is compared
            // instead.
            if (activeKind == Guid.Empty)
            {
                activeKind = kindId;
            }

            return activeKind == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.E);
        }

        /// <summary>
        /// Appends a CreditorMember for each contact in rows that has a claim amount, an
        /// excluded-vote claim or a joint claim, skipping Ids already in members.
        /// </summary>
        private static void AddCreditorMembers(BankContactCollection.VoteTable rows, List<OBVEVO.Domain.CreditorMeetings.Member.CreditorMember> members, string status, Guid procedureId, DateTime date, byte type, CreditorRegistryDataSet claims)
        {
            log.WarnFormat(StringTable.Bjw());

            // Joint claims are the rows with Column45 set, which CalculateClaimSum leaves out, so
            // each claim row either feeds a contact's own sum or marks it as a joint holder.
            List<CreditorRegistryDataSet.CreditorRegistryRow> jointClaims = claims.a.Where(r => !r.IsColumn45Null()).ToList();
            bool checkVoting = IsVotingCheckRequired(procedureId);

            foreach (BankContactCollection.ContactRow contact in rows.Rows)
            {
                // An earlier pass keeps its entry for the same contact, so the caller's call order
                // decides which type's sum is used.
                if (members.Any(m => m.Id.Equals(contact.A)))
                {
                    continue;
                }

                OBVEVO.Domain.CreditorMeetings.Claim.ClaimSum sum = CalculateClaimSum(procedureId, contact, date, type, claims, checkVoting);
                Guid[] jointIds = jointClaims.Where(r => r.ContactId == contact.A).Select(r => r.SupplierId).ToArray();

                // A contact is skipped only when it has no non-zero amount, no NotAllVote and no
                // joint claim. Example: NotDeposit 0 and Deposit 0 with NotAllVote false and no
                // joint rows is skipped.
                if (!HasAmount(sum) && (sum == null || !sum.NotAllVote) && jointIds.Length == 0)
                {
                    continue;
                }

                // A contact kept only for its joint claims gets an empty sum, because
                // ParseCreditorMember copies fields from it.
                if (sum == null)
                {
                    sum = new OBVEVO.Domain.CreditorMeetings.Claim.ClaimSum();
                }

                // Without voting checks or without excluded claims a member can vote; otherwise
                // HasVotingAmount decides. Example: NotDeposit 0, Deposit null and NotAllVote true
                // give CanVote false.
                bool canVote = (checkVoting && sum.NotAllVote) ? HasVotingAmount(sum) : true;

                members.Add(ParseCreditorMember(contact, status, canVote, sum, jointIds, true));
            }

            log.WarnFormat(StringTable.BjX());
        }

        /// <summary>
        /// Builds one ClaimGroup for each supplier's joint claims starting by date, judging the
        /// group by its first claim and listing the contacts of all its claims.
        /// </summary>
        private static void AddClaimGroups(List<OBVEVO.Domain.CreditorMeetings.Claim.ClaimGroup> groups, DateTime date, CreditorRegistryDataSet claims, Guid procedureId)
        {
            log.WarnFormat(StringTable.Bjx());

            // Only the date part is compared, so a claim starting later on the same day as date is
            // included.
            var grouped = claims.a.Where(r => !r.IsColumn45Null() && r.StartDate2.Date <= date.Date).ToList().GroupBy(r => r.SupplierId);
            bool checkVoting = IsVotingCheckRequired(procedureId);

            foreach (var group in grouped)
            {
                IEnumerable<Guid> contactIds = group.Select(r => r.ContactId);
                CreditorRegistryDataSet.CreditorRegistryRow first = group.First();
                OBVEVO.Domain.CreditorMeetings.Claim.ClaimSum sum = CalculateGroupClaimSum(first, date, checkVoting);

                // A null sum drops the group silently, and an empty sum from an excluded claim
                // fails the amount check below.
                if (sum != null)
                {
                    if (!HasAmount(sum) && !sum.NotAllVote)
                    {
                        continue;
                    }

                    // NotAllVote is only set by CalculateGroupClaimSum when checkVoting is on, so
                    // testing it alone gives the same result as the checkVoting test in
                    // AddCreditorMembers.
                    bool canVote = sum.NotAllVote ? HasVotingAmount(sum) : true;

                    groups.Add(ParseClaimGroup(first, canVote, sum, contactIds.ToArray()));
                }
            }

            log.WarnFormat(StringTable.BjY());
        }

        /// <summary>
        /// Collects, without duplicates, the contact Ids of every supplier group whose first joint
        /// claim has an amount or excluded-vote claim; unlike AddClaimGroups there is no start-date
        /// filter.
        /// </summary>
        private static void CollectClaimCreditorIds(List<Guid> ids, DateTime date, CreditorRegistryDataSet claims, Guid procedureId)
        {
            log.WarnFormat(StringTable.Bjy());

            // The group list and the voting setting are recomputed on every call, including every
            // AddNotifyMembers pass.
            var grouped = claims.a.Where(r => !r.IsColumn45Null()).ToList().GroupBy(r => r.SupplierId);
            bool checkVoting = IsVotingCheckRequired(procedureId);

            foreach (var group in grouped)
            {
                IEnumerable<Guid> contactIds = group.Select(r => r.ContactId);
                OBVEVO.Domain.CreditorMeetings.Claim.ClaimSum sum = CalculateGroupClaimSum(group.First(), date, checkVoting);

                if (sum != null)
                {
                    if (!HasAmount(sum) && !sum.NotAllVote)
                    {
                        continue;
                    }

                    foreach (Guid id in contactIds)
                    {
                        if (!ids.Contains(id))
                        {
                            ids.Add(id);
                        }
                    }
                }
            }

            log.WarnFormat(StringTable.BjZ());
        }

        /// <summary>
        /// Appends NotifyMembers for contacts in rows with a claim amount, an excluded-vote claim,
        /// or membership in a qualifying joint group, skipping Ids already present.
        /// </summary>
        private static void AddNotifyMembers(BankContactCollection.VoteTable rows, List<OBVEVO.Domain.CreditorMeetings.Member.NotifyMember> members, string status, Guid procedureId, DateTime date, byte type, CreditorRegistryDataSet claims)
        {
            log.WarnFormat(StringTable.Bjz());

            List<Guid> claimCreditorIds = new List<Guid>();
            // Joint membership here comes from CollectClaimCreditorIds, which requires the group's
            // own claim to qualify, whereas AddCreditorMembers accepts any joint row for the
            // contact.
            CollectClaimCreditorIds(claimCreditorIds, date, claims, procedureId);
            bool checkVoting = IsVotingCheckRequired(procedureId);

            foreach (BankContactCollection.ContactRow contact in rows.Rows)
            {
                if (members.Any(m => m.Id.Equals(contact.A)))
                {
                    continue;
                }

                OBVEVO.Domain.CreditorMeetings.Claim.ClaimSum sum = CalculateClaimSum(procedureId, contact, date, type, claims, checkVoting);

                // Same skip rule as AddCreditorMembers, but with the collected joint contact Ids
                // in place of the contact's own joint rows.
                if (!HasAmount(sum) && (sum == null || !sum.NotAllVote) && !claimCreditorIds.Contains(contact.A))
                {
                    continue;
                }

                members.Add(ParseNotifyMember(contact, status, true));
            }

            log.WarnFormat(StringTable.BKA());
        }

        /// <summary>
        /// Adds only contacts whose group a equals CreditorGroup.Person2, skipping Ids already in
        /// members.
        /// </summary>
        private static void AddPersonNotifyMembers(BankContactCollection contacts, List<OBVEVO.Domain.CreditorMeetings.Member.NotifyMember> members, string status)
        {
            log.WarnFormat(StringTable.BKb());

            foreach (BankContactCollection.ContactRow contact in contacts.A)
            {
                if (members.Any(m => m.Id == contact.A))
                {
                    continue;
                }

                // Contacts of any other group are passed over without a log entry.
                if (contact.a.Equals(RecordHelper.GetEnumGuid(RecordHelper.CreditorGroup.Person2)))
                {
                    members.Add(ParseNotifyMember(contact, status, true));
                }
            }

            log.WarnFormat(StringTable.BKC());
        }

        /// <summary>
        /// For records whose w() is true a new person contact is created; for the rest the contact
        /// keyed by record.g is loaded and added. The contacts parameter is not read.
        /// </summary>
        private static void AddAgendaNotifyMembers(ReportDataSet report, BankContactCollection contacts, List<OBVEVO.Domain.CreditorMeetings.Member.NotifyMember> members, string status)
        {
            log.WarnFormat(StringTable.BKc());

            BankContactCollection newContacts = new BankContactCollection();
            // The loop itself adds only the loaded contacts; members for newly created contacts
            // are added after the inserts, so they follow all existing ones.
            foreach (ReportDataSet.eyc record in report.A)
            {
                if (record.w())
                {
                    AddContactForRecord(record, newContacts);
                }
                else
                {
                    AddPersonNotifyMembers(AddressRepository.LoadByKey(record.g, null, null), members, status);
                }
            }

            // New contacts are inserted and the report saved with their Ids in g before they are
            // added as members; this only happens when newContacts.A.ab is above zero.
            if (newContacts.A.ab > 0)
            {
                AddressRepository.InsertAddresses(newContacts, null);
                RecordRepository.UpdateModified(report);
                AddPersonNotifyMembers(newContacts, members, status);
            }

            log.WarnFormat(StringTable.BKc());
        }

        /// <summary>
        /// Creates a Person2 contact in memory from the record's B, a and b values and ties the two
        /// together; nothing is stored until the caller inserts contacts and saves the report.
        /// </summary>
        private static void AddContactForRecord(ReportDataSet.eyc record, BankContactCollection contacts)
        {
            log.WarnFormat(StringTable.BKD());

            BankContactCollection.ContactRow contact = AddressRepository.NewAddressRow(contacts);
            contact.a = RecordHelper.GetEnumGuid(RecordHelper.CreditorGroup.Person2);
            contact.b = record.B;
            contact.B = record.a;
            contact.C = record.b;

            // The same new GUID becomes the contact key and record.g, so saving the report keeps
            // the record pointing at the new contact.
            Guid id = Guid.NewGuid();
            contact.A = id;
            record.g = id;

            contacts.A.A(contact);

            log.WarnFormat(StringTable.BKd());
        }

        /// <summary>
        /// Same flow as AddAgendaNotifyMembers but producing CreditorMember objects; the contacts
        /// parameter is not read.
        /// </summary>
        private static void AddAgendaCreditorMembers(ReportDataSet report, BankContactCollection contacts, List<OBVEVO.Domain.CreditorMeetings.Member.CreditorMember> members, string status)
        {
            log.WarnFormat(StringTable.BKE());

            BankContactCollection newContacts = new BankContactCollection();
            foreach (ReportDataSet.eyc record in report.A)
            {
                if (!record.w())
                {
                    AddPersonCreditorMembers(AddressRepository.LoadByKey(record.g, null, null), members, status);
                }
                else
                {
                    AddContactForRecord(record, newContacts);
                }
            }

            if (newContacts.A.ab > 0)
            {
                AddressRepository.InsertAddresses(newContacts, null);
                RecordRepository.UpdateModified(report);
                AddPersonCreditorMembers(newContacts, members, status);
            }

            log.WarnFormat(StringTable.BKe());
        }

        /// <summary>
        /// Adds Person2 contacts as CreditorMembers that can vote, with no ClaimSum and no joint
        /// claims.
        /// </summary>
        private static void AddPersonCreditorMembers(BankContactCollection contacts, List<OBVEVO.Domain.CreditorMeetings.Member.CreditorMember> members, string status)
        {
            log.WarnFormat(StringTable.BKF());

            foreach (BankContactCollection.ContactRow contact in contacts.A)
            {
                if (members.Any(m => m.Id == contact.A))
                {
                    continue;
                }

                if (contact.a.Equals(RecordHelper.GetEnumGuid(RecordHelper.CreditorGroup.Person2)))
                {
                    // The four-argument ParseCreditorMember leaves ClaimSum unset, so these
                    // members are not suitable input for MergeCreditorMembers.
                    members.Add(ParseCreditorMember(contact, status, true, null));
                }
            }

            log.WarnFormat(StringTable.BKf());
        }

        /// <summary>
        /// Builds notify members for one meeting: first building creditors tied to ownerId, then
        /// registry and other creditors with isChecked false; earlier passes keep their entries for
        /// duplicate Ids.
        /// </summary>
        public static string GetNotifyMembersForMeeting(Guid procedureId, Guid ownerId, DateTime date)
        {
            log.WarnFormat(StringTable.BKG());

            string status = EnumTitles.GetTitle(CreditorRole.CompetitiveCreditor);
            List<OBVEVO.Domain.CreditorMeetings.Member.NotifyMember> members = new List<OBVEVO.Domain.CreditorMeetings.Member.NotifyMember>();

            CreditorRegistryDataSet buildingClaims = new CreditorRegistryDataSet();
            // MarkRows is given the empty buildingClaims dataset before LoadByGuidPair and
            // FillById fill it for this owner.
            AmountQueries.MarkRows(procedureId, buildingClaims, null, false);
            DataSetLoader2.LoadByGuidPair(procedureId, ownerId, buildingClaims, null);
            LedgerRepository.FillById(buildingClaims, procedureId);
            BankContactCollection contacts = AddressRepository.LoadByContact(ownerId);

            foreach (CreditorRegistryDataSet.CreditorRow group in buildingClaims.A)
            {
                // Each creditor group's contacts are those whose A equals the group's a; a group
                // is processed only when it has claims with neither IsActive3 nor IsVerified set.
                List<BankContactCollection.ContactRow> groupContacts = contacts.A.Where(c => c.A == group.a).ToList();
                decimal? amount = null;
                var groupClaims = buildingClaims.a.Where(r => r.CreditorId == group.A && !r.IsActive3 && !r.IsVerified);
                if (groupClaims.Any())
                {
                    amount = groupClaims.Sum(r => r.Balance2);
                    // Building members get the PartyBuilding title as status and isChecked true.
                    AddBuildingNotifyMembers(groupContacts, members, EnumTitles.GetTitle(CreditorRole.PartyBuilding), procedureId, amount, buildingClaims, date);
                }
            }

            byte firstKind = 1;
            byte secondKind = 2;
            byte registryType = 10;
            byte otherType = 3;

            BankContactCollection.VoteTable firstRows = DataSetLoader2.LoadMappedRows(procedureId, date, firstKind, registryType);
            BankContactCollection.VoteTable secondRows = DataSetLoader2.LoadMappedRows(procedureId, date, secondKind, registryType);

            CreditorRegistryDataSet claims = new CreditorRegistryDataSet();
            DataSetLoader2.LoadFilteredByIds(procedureId, claims, true, null);
            AmountQueries.LoadWithRestDate(claims, date, procedureId);
            LedgerRepository.FillById(claims, procedureId);

            // Building members were added first, so a contact found again here keeps its building
            // entry.
            AddVotingNotifyMembers(secondRows, members, status, procedureId, date, registryType, claims);
            AddVotingNotifyMembers(firstRows, members, status, procedureId, date, registryType, claims);

            BankContactCollection.VoteTable firstOtherRows = DataSetLoader2.LoadMappedRows(procedureId, date, firstKind, otherType);
            BankContactCollection.VoteTable secondOtherRows = DataSetLoader2.LoadMappedRows(procedureId, date, secondKind, otherType);

            DataSetLoader2.LoadFilteredByIds(procedureId, claims, true, null);
            AmountQueries.LoadWithRestDate(claims, date, procedureId);

            AddVotingNotifyMembers(secondOtherRows, members, status, procedureId, date, otherType, claims);
            AddVotingNotifyMembers(firstOtherRows, members, status, procedureId, date, otherType, claims);

            log.WarnFormat(StringTable.BKg());
            log.WarnFormat(StringTable.BKH());

            return JsonConvert.SerializeObject(members);
        }

        /// <summary>
        /// Like AddNotifyMembers but with voting checks off, so NotAllVote plays no part, and
        /// members are marked isChecked false.
        /// </summary>
        private static void AddVotingNotifyMembers(BankContactCollection.VoteTable rows, List<OBVEVO.Domain.CreditorMeetings.Member.NotifyMember> members, string status, Guid procedureId, DateTime date, byte type, CreditorRegistryDataSet claims)
        {
            log.WarnFormat(StringTable.BKh());

            List<Guid> claimCreditorIds = new List<Guid>();
            CollectClaimCreditorIds(claimCreditorIds, date, claims, procedureId);

            foreach (BankContactCollection.ContactRow contact in rows.Rows)
            {
                if (members.Any(m => m.Id.Equals(contact.A)))
                {
                    continue;
                }

                OBVEVO.Domain.CreditorMeetings.Claim.ClaimSum sum = CalculateClaimSum(procedureId, contact, date, type, claims, false);

                // A contact stays when it has a non-zero amount or belongs to a qualifying joint
                // group.
                if (!HasAmount(sum) && !claimCreditorIds.Contains(contact.A))
                {
                    continue;
                }

                // isChecked false marks these entries as unselected, unlike the building members
                // added before them.
                members.Add(ParseNotifyMember(contact, status, false));
            }

            log.WarnFormat(StringTable.BKI());
        }

        /// <summary>
        /// CreditorMember counterpart of GetNotifyMembersForMeeting: building creditors of ownerId
        /// first, then registry and other creditors without claim sums or voting rights.
        /// </summary>
        public static string GetCreditorMembersForMeeting(Guid procedureId, Guid ownerId, DateTime date)
        {
            log.WarnFormat(StringTable.BKi());

            string status = EnumTitles.GetTitle(CreditorRole.CompetitiveCreditor);
            byte firstKind = 1;
            byte secondKind = 2;
            byte registryType = 10;
            byte otherType = 3;

            CreditorRegistryDataSet claims = new CreditorRegistryDataSet();
            CreditorRegistryDataSet buildingClaims = new CreditorRegistryDataSet();
            // FillById fills claims here before LoadFilteredByIds and LoadWithRestDate run on it
            // further down.
            LedgerRepository.FillById(claims, procedureId);

            List<OBVEVO.Domain.CreditorMeetings.Member.CreditorMember> members = new List<OBVEVO.Domain.CreditorMeetings.Member.CreditorMember>();

            LedgerRepository.FillById(buildingClaims, procedureId);
            AmountQueries.MarkRows(procedureId, buildingClaims, null, false);
            DataSetLoader2.LoadByGuidPair(procedureId, ownerId, buildingClaims, null);
            BankContactCollection contacts = AddressRepository.LoadByContact(ownerId);

            foreach (CreditorRegistryDataSet.CreditorRow group in buildingClaims.A)
            {
                List<BankContactCollection.ContactRow> groupContacts = contacts.A.Where(c => c.A == group.a).ToList();
                decimal? amount = null;
                var groupClaims = buildingClaims.a.Where(r => r.CreditorId == group.A && !r.IsActive3 && !r.IsVerified);
                if (groupClaims.Any())
                {
                    amount = groupClaims.Sum(r => r.Balance2);
                    // Building members here get the CompetitiveCreditor title, unlike the
                    // PartyBuilding title used by GetNotifyMembersForMeeting.
                    AddBuildingCreditorMembers(groupContacts, members, EnumTitles.GetTitle(CreditorRole.CompetitiveCreditor), procedureId, amount, buildingClaims, date);
                }
            }

            BankContactCollection.VoteTable firstRows = DataSetLoader2.LoadMappedRows(procedureId, date, firstKind, registryType);
            BankContactCollection.VoteTable secondRows = DataSetLoader2.LoadMappedRows(procedureId, date, secondKind, registryType);

            DataSetLoader2.LoadFilteredByIds(procedureId, claims, true, null);
            AmountQueries.LoadWithRestDate(claims, date, procedureId);

            // Kind 2 before kind 1, with building members already present, so earlier entries win
            // for duplicate Ids.
            AddVotingCreditorMembers(secondRows, members, status, procedureId, date, registryType, claims);
            AddVotingCreditorMembers(firstRows, members, status, procedureId, date, registryType, claims);

            BankContactCollection.VoteTable firstOtherRows = DataSetLoader2.LoadMappedRows(procedureId, date, firstKind, otherType);
            // The kind 2 other rows are loaded inline but still processed before the kind 1 rows.
            AddVotingCreditorMembers(DataSetLoader2.LoadMappedRows(procedureId, date, secondKind, otherType), members, status, procedureId, date, otherType, claims);
            AddVotingCreditorMembers(firstOtherRows, members, status, procedureId, date, otherType, claims);

            log.WarnFormat(StringTable.BKJ());
            log.WarnFormat(StringTable.BKH());

            return JsonConvert.SerializeObject(members);
        }

        /// <summary>
        /// Adds building contacts that have a building amount or belong to a qualifying joint
        /// group, skipping Ids already present.
        /// </summary>
        private static void AddBuildingNotifyMembers(List<BankContactCollection.ContactRow> contacts, List<OBVEVO.Domain.CreditorMeetings.Member.NotifyMember> members, string status, Guid procedureId, decimal? amount, CreditorRegistryDataSet claims, DateTime date)
        {
            log.WarnFormat(StringTable.BKj());

            List<Guid> claimCreditorIds = new List<Guid>();
            CollectClaimCreditorIds(claimCreditorIds, date, claims, procedureId);

            foreach (BankContactCollection.ContactRow contact in contacts)
            {
                if (members.Any(m => m.Id.Equals(contact.A)))
                {
                    continue;
                }

                // CalculateBuildingClaimSum is used instead of CalculateClaimSum, so the group d
                // value and row priority are not checked.
                OBVEVO.Domain.CreditorMeetings.Claim.ClaimSum sum = CalculateBuildingClaimSum(procedureId, contact, date, 100, claims);

                if (!HasAmount(sum) && !claimCreditorIds.Contains(contact.A))
                {
                    continue;
                }

                members.Add(ParseNotifyMember(contact, status, true));
            }

            log.WarnFormat(StringTable.BKK());
        }

        /// <summary>
        /// Adds building contacts with an amount or joint claims as CreditorMembers that can vote,
        /// copying the building sum.
        /// </summary>
        private static void AddBuildingCreditorMembers(List<BankContactCollection.ContactRow> contacts, List<OBVEVO.Domain.CreditorMeetings.Member.CreditorMember> members, string status, Guid procedureId, decimal? amount, CreditorRegistryDataSet claims, DateTime date)
        {
            log.WarnFormat(StringTable.BKk());

            List<CreditorRegistryDataSet.CreditorRegistryRow> jointClaims = claims.a.Where(r => !r.IsColumn45Null()).ToList();

            foreach (BankContactCollection.ContactRow contact in contacts)
            {
                if (members.Any(m => m.Id.Equals(contact.A)))
                {
                    continue;
                }

                OBVEVO.Domain.CreditorMeetings.Claim.ClaimSum sum = CalculateBuildingClaimSum(procedureId, contact, date, 100, claims);
                Guid[] jointIds = jointClaims.Where(r => r.ContactId == contact.A).Select(r => r.SupplierId).ToArray();

                if (!HasAmount(sum) && jointIds.Length == 0)
                {
                    continue;
                }

                if (sum == null)
                {
                    sum = new OBVEVO.Domain.CreditorMeetings.Claim.ClaimSum();
                }

                // CanVote is true here regardless of the sum, and a contact kept only for joint
                // claims carries an empty ClaimSum.
                members.Add(ParseCreditorMember(contact, status, true, sum, jointIds, true));
            }

            log.WarnFormat(StringTable.BKL());
        }

        /// <summary>
        /// Variant of the building branch of CalculateClaimSum that ignores the group d value and
        /// requires a Title on open rows instead of priority 0; only type 100 can produce a sum,
        /// and Deposit is never set.
        /// </summary>
        private static OBVEVO.Domain.CreditorMeetings.Claim.ClaimSum CalculateBuildingClaimSum(Guid procedureId, BankContactCollection.ContactRow contact, DateTime date, byte type, CreditorRegistryDataSet claims)
        {
            log.WarnFormat(StringTable.BKl());

            // Both callers shown pass type 100; with any other type a matching group still returns
            // null because no branch assigns an amount.
            List<CreditorRegistryDataSet.CreditorRow> groups = claims.A.Where(r => r.a == contact.A && r.D == type).ToList();
            List<CreditorRegistryDataSet.CreditorRegistryRow> rows = new List<CreditorRegistryDataSet.CreditorRegistryRow>();
            if (groups.Count == 0)
            {
                return null;
            }

            decimal? notDeposit = null;
            decimal? deposit = null;

            if (type == 100)
            {
                foreach (CreditorRegistryDataSet.CreditorRow group in groups)
                {
                    rows.AddRange(claims.a.Where(r => r.CreditorId == group.A && r.IsColumn45Null()).ToList());
                    AmountQueries.MarkClaimsWithMatches(rows, date, procedureId, claims);

                    List<CreditorRegistryDataSet.CreditorRegistryRow> active = rows.Where(r => r.IsActive && (r.IsApproved || r.IsOrdinalNull()) && r.Rank == 0).ToList();
                    if (active.Any())
                    {
                        group.IsLocked = active.Where(r => !r.IsApproved).ToList().Count == 0;
                    }
                    else
                    {
                        group.IsLocked = false;
                    }

                    if (!group.IsLocked)
                    {
                        // Open rows need a Title, a start by date, activity, rank 0 and no
                        // approval; their Balance2 values are summed over all groups seen so far.
                        List<CreditorRegistryDataSet.CreditorRegistryRow> open = rows.Where(r => !r.IsTitleNull() && r.StartDate2 <= date && r.IsActive && r.Rank == 0 && !r.IsApproved).ToList();
                        if (open.Any())
                        {
                            notDeposit = open.Sum(r => r.Balance2);
                        }
                    }
                }
            }

            // NotAllVote is never set here, so building sums never restrict voting.
            if (notDeposit.HasValue || deposit.HasValue)
            {
                log.WarnFormat(StringTable.BKM());
                return new OBVEVO.Domain.CreditorMeetings.Claim.ClaimSum { NotDeposit = notDeposit, Deposit = deposit };
            }

            log.WarnFormat(StringTable.BKM());
            return null;
        }

        /// <summary>
        /// Adds contacts with an amount or joint claims as CreditorMembers that cannot vote.
        /// </summary>
        private static void AddVotingCreditorMembers(BankContactCollection.VoteTable rows, List<OBVEVO.Domain.CreditorMeetings.Member.CreditorMember> members, string status, Guid procedureId, DateTime date, byte type, CreditorRegistryDataSet claims)
        {
            log.WarnFormat(StringTable.BKm());

            List<CreditorRegistryDataSet.CreditorRegistryRow> jointClaims = claims.a.Where(r => !r.IsColumn45Null()).ToList();

            foreach (BankContactCollection.ContactRow contact in rows.Rows)
            {
                if (members.Any(m => m.Id.Equals(contact.A)))
                {
                    continue;
                }

                OBVEVO.Domain.CreditorMeetings.Claim.ClaimSum sum = CalculateClaimSum(procedureId, contact, date, type, claims, false);
                Guid[] jointIds = jointClaims.Where(r => r.ContactId == contact.A).Select(r => r.SupplierId).ToArray();

                if (!HasAmount(sum) && jointIds.Length == 0)
                {
                    continue;
                }

                // The computed sum only decides inclusion; each member receives a new empty
                // ClaimSum, so no amounts appear for these entries.
                sum = new OBVEVO.Domain.CreditorMeetings.Claim.ClaimSum();
                members.Add(ParseCreditorMember(contact, status, false, sum, jointIds, true));
            }

            log.WarnFormat(StringTable.BKN());
        }

        /// <summary>
        /// Returns the joint claim groups relevant to the meeting of ownerId as ClaimGroup JSON.
        /// </summary>
        public static string GetClaimGroupsForMeeting(Guid procedureId, Guid ownerId, DateTime date)
        {
            log.WarnFormat(StringTable.BKn());

            List<OBVEVO.Domain.CreditorMeetings.Claim.ClaimGroup> groups = new List<OBVEVO.Domain.CreditorMeetings.Claim.ClaimGroup>();
            CreditorRegistryDataSet claims = new CreditorRegistryDataSet();
            DataSetLoader2.LoadFilteredByIds(procedureId, claims, true, null);
            AmountQueries.LoadWithRestDate(claims, date, procedureId);

            AddMeetingClaimGroups(groups, ownerId, date, claims, procedureId);

            log.WarnFormat(StringTable.BKO());
            log.WarnFormat(StringTable.BKo());

            return JsonConvert.SerializeObject(groups);
        }

        /// <summary>
        /// Groups joint claims starting by date by supplier; status-100 groups are included only
        /// when their creditor belongs to ownerId and can vote, while other groups are included
        /// without amounts and cannot vote.
        /// </summary>
        private static void AddMeetingClaimGroups(List<OBVEVO.Domain.CreditorMeetings.Claim.ClaimGroup> groups, Guid ownerId, DateTime date, CreditorRegistryDataSet claims, Guid procedureId)
        {
            log.WarnFormat(StringTable.BKP());

            foreach (var group in claims.a.Where(r => !r.IsColumn45Null() && r.StartDate2.Date <= date.Date).ToList().GroupBy(r => r.SupplierId))
            {
                List<Guid> contactIds = new List<Guid>();
                foreach (CreditorRegistryDataSet.CreditorRegistryRow claim in group)
                {
                    contactIds.Add(claim.ContactId);
                }

                CreditorRegistryDataSet.CreditorRegistryRow first = group.First();
                CreditorRegistryDataSet creditorData = new CreditorRegistryDataSet();
                // One dataset load per supplier group; indexing [0] requires the creditor row of
                // the first claim to exist, and it is loaded even for groups that are skipped.
                DataSetLoader2.LoadDataSetInTransaction(first.CreditorId, creditorData, null);
                CreditorRegistryDataSet.CreditorRow creditor = creditorData.A[0];

                OBVEVO.Domain.CreditorMeetings.Claim.ClaimSum sum = CalculateGroupClaimSum(first, date, false);
                if (sum != null)
                {
                    if (!HasAmount(sum))
                    {
                        continue;
                    }

                    bool canVote = false;
                    // For status 100 the creditor row must have an() false and B equal to ownerId,
                    // otherwise the group is left out.
                    if (first.StatusCode == 100)
                    {
                        canVote = true;
                        if (!creditor.an() && creditor.B == ownerId)
                        {
                            groups.Add(ParseClaimGroup(first, canVote, sum, contactIds.ToArray()));
                        }
                    }
                    else
                    {
                        // Non-status-100 groups keep only their membership: the computed amounts
                        // are replaced by an empty ClaimSum.
                        sum = new OBVEVO.Domain.CreditorMeetings.Claim.ClaimSum();
                        groups.Add(ParseClaimGroup(first, canVote, sum, contactIds.ToArray()));
                    }
                }
            }

            log.WarnFormat(StringTable.BKp());
        }

        /// <summary>
        /// Splits a passport string into serial, number and issuer, falling back to placing the
        /// whole string in the issuer slot when the parts do not match the expected patterns.
        /// </summary>
        private static string[] ParsePassport(string passport)
        {
            log.WarnFormat(StringTable.BKQ());

            string[] result = new string[] { StringTable.ao(), StringTable.ao(), StringTable.ao() };
            Regex separator = new Regex(StringTable.BKq());
            Regex serialPattern = new Regex(StringTable.CachedString1047());
            Regex numberPattern = new Regex(StringTable.CachedString1041());

            // At most three parts are produced, so the third part keeps any further separators; a
            // null passport makes Regex.Split throw ArgumentNullException.
            string[] parts = separator.Split(passport, 3);
            if (parts.Length == 3 && serialPattern.IsMatch(parts[0]) && numberPattern.IsMatch(parts[1]))
            {
                for (int i = 0; i < 3; i++)
                {
                    result[i] = parts[i];
                }
            }
            else
            {
                // When the split does not give three parts matching both patterns, serial and
                // number stay ao() and the whole input becomes the issuer.
                result[2] = passport;
            }

            log.WarnFormat(StringTable.BKR());

            return result;
        }

        #endregion Members

        #region Creditor

        /// <summary>
        /// Получает доступные в протоколе собрания типы юр.адресов
        /// </summary>
        public static string GetTypedAddressesJson(Guid debtorId, Guid creditorId, Guid meetingId, ProcedureStage procedureType, string dateTime, bool hc)
        {
            // Six typed addresses are built in a fixed order; debtorId feeds GetDebtorData and
            // GetCreditorData, creditorId feeds GetVoteMemberPost, and each GetMeetingAddress call
            // reloads the meetings and parses dateTime again. Stage2 selects BKt() as the format
            // argument of the three meeting labels, other stages aEv().
            log.WarnFormat("MeetingDataExport.GetTypedAddressesJson() - Начало");

            OBVEVO.Domain.CreditorMeetings.Info.TypedAddress[] ta = new OBVEVO.Domain.CreditorMeetings.Info.TypedAddress[]
                                                                    {
                                                                        new OBVEVO.Domain.CreditorMeetings.Info.TypedAddress
                                                                        {
                                                                            TypeName = StringTable.BKS(),
                                                                            Address = GetDebtorData(debtorId)
                                                                        },
                                                                        new OBVEVO.Domain.CreditorMeetings.Info.TypedAddress
                                                                        {
                                                                            TypeName = StringTable.BKs(),
                                                                            Address = GetVoteMemberPost(creditorId)
                                                                        },
                                                                        new OBVEVO.Domain.CreditorMeetings.Info.TypedAddress
                                                                        {
                                                                            TypeName = String.Format(StringTable.BKT(),
                                                                            procedureType == ProcedureStage.Stage2 ? StringTable.BKt() : StringTable.aEv()),
                                                                            Address = GetMeetingAddress(meetingId, procedureType, dateTime, hc, OBVEVO.Domain.CreditorMeetings.Info.MeetingAddressType.MeetingAddress)
                                                                        },
                                                                        new OBVEVO.Domain.CreditorMeetings.Info.TypedAddress
                                                                        {
                                                                            TypeName = StringTable.BKU(),
                                                                            Address = GetCreditorData(debtorId)
                                                                        },
                                                                        new OBVEVO.Domain.CreditorMeetings.Info.TypedAddress
                                                                        {
                                                                            TypeName = String.Format(StringTable.BKu(),
                                                                            procedureType == ProcedureStage.Stage2 ? StringTable.BKt() : StringTable.aEv()),
                                                                            Address = GetMeetingAddress(meetingId, procedureType, dateTime, hc, OBVEVO.Domain.CreditorMeetings.Info.MeetingAddressType.AcquaintanceAddress)
                                                                        },
                                                                        new OBVEVO.Domain.CreditorMeetings.Info.TypedAddress
                                                                        {
                                                                            TypeName = String.Format(StringTable.BKV(),
                                                                            procedureType == ProcedureStage.Stage2 ? StringTable.BKt() : StringTable.aEv()),
                                                                            Address = GetMeetingAddress(meetingId, procedureType, dateTime, hc, OBVEVO.Domain.CreditorMeetings.Info.MeetingAddressType.ViewResultAddress)
                                                                        }
                                                                    };

            log.WarnFormat("MeetingDataExport.GetTypedAddressesJson() - Окончание");

            return JsonConvert.SerializeObject(ta, JsonSettings);
        }

        /// <summary>
        /// Builds an address from the first manager row of the given id; Column29 selects which
        /// column set is used.
        /// </summary>
        private static OBVEVO.Domain.CreditorMeetings.Member.MemberAddress GetDebtorData(Guid procedureId)
        {
            log.WarnFormat("MeetingDataExport.GetDebtorData() - Начало");

            OBVEVO.Domain.CreditorMeetings.Member.MemberAddress ma = new OBVEVO.Domain.CreditorMeetings.Member.MemberAddress();

            ManagerDataSet oa = DebtorRepository2.B(procedureId);
            if (oa.Managers.aM > 0)
            {
                ManagerDataSet.ManagerRow da = oa.Managers[0];
                // 0 uses columns 06, 08 and 09 and 1 uses columns 21, 23 and 24 for subject, city
                // and street; 2 puts only a normalized Column25 in the street; any other value
                // leaves the address empty.
                switch (da.Column29)
                {
                    case 0:
                        ma.Index = StringTable.ao();

                        if (!da.IsColumn06Null())
                        {
                            ma.Subject.Id = StringTable.LocalText511();
                            ma.Subject.Text = da.Column06;
                        }
                        if (!da.IsColumn08Null())
                        {
                            ma.City.Id = StringTable.LocalText511();
                            ma.City.Text = da.Column08;
                        }
                        if (!da.IsColumn09Null())
                        {
                            ma.Street.Id = StringTable.LocalText511();
                            ma.Street.Text = da.Column09;
                        }

                        break;

                    case 1:
                        ma.Index = StringTable.ao();

                        if (!da.IsColumn21Null())
                        {
                            ma.Subject.Id = StringTable.LocalText511();
                            ma.Subject.Text = da.Column21;
                        }
                        if (!da.IsColumn23Null())
                        {
                            ma.City.Id = StringTable.LocalText511();
                            ma.City.Text = da.Column23;
                        }
                        if (!da.IsColumn24Null())
                        {
                            ma.Street.Id = StringTable.LocalText511();
                            ma.Street.Text = da.Column24;
                        }
                        break;

                    // Index is not reset in case 2, unlike cases 0 and 1.
                    case 2:
                        if (!da.IsColumn25Null())
                        {
                            ma.Street.Id = StringTable.LocalText511();
                            ma.Street.Text = NormalizeAddressString(da.Column25);
                        }
                        break;
                }
            }
            // AddressString is filled from ToString even when no manager row exists, so the result
            // is never null.
            ma.AddressString = ma.ToString();

            log.WarnFormat("MeetingDataExport.GetDebtorData() - Окончание");

            return ma;
        }

        /// <summary>
        /// Returns the address stored as JSON in Column48 of the first manager row, normalized;
        /// null when a manager row exists but Column48 is null, and an empty address when there is
        /// no manager row.
        /// </summary>
        private static OBVEVO.Domain.CreditorMeetings.Member.MemberAddress GetCreditorData(Guid procedureId)
        {
            log.WarnFormat("MeetingDataExport.GetCreditorData() - Начало");

            OBVEVO.Domain.CreditorMeetings.Member.MemberAddress ma = null;

            ManagerDataSet.ManagerRow da = DebtorRepository2.B(procedureId).Managers.FirstOrDefault();
            if (da != null)
            {
                // Column48 holds a serialized MemberAddress, and only its AddressString is
                // cleaned.
                if (!da.IsColumn48Null())
                {
                    ma = JsonConvert.DeserializeObject<OBVEVO.Domain.CreditorMeetings.Member.MemberAddress>(da.Column48);
                    ma.AddressString = NormalizeAddressString(ma.AddressString);
                }
            }
            else
            {
                // The no-manager case returns an empty object while the missing-column case above
                // returns null, so callers get two different results for missing data.
                ma = new OBVEVO.Domain.CreditorMeetings.Member.MemberAddress();
            }

            log.WarnFormat("MeetingDataExport.GetCreditorData() - Окончание");

            return ma;
        }

        /// <summary>
        /// Replaces every match of the BKY() pattern with ao(); the Regex is built on each call.
        /// </summary>
        public static string NormalizeAddressString(string value)
        {
            Regex grbgReg = new Regex(StringTable.BKY());
            return grbgReg.Replace(value, StringTable.ao());
        }

        /// <summary>
        /// The log lines, including the success line, are written before the address is loaded, so
        /// they appear even when loading throws.
        /// </summary>
        public static string GetDebtorAddressJson(Guid procedureId)
        {
            log.WarnFormat("MeetingDataExport.GetDebtorAddressJson() - Начало");
            log.WarnFormat("MeetingDataExport.GetDebtorAddressJson() - Успешный конец");
            log.WarnFormat("MeetingDataExport.GetDebtorAddressJson() - Окончание");

            return JsonConvert.SerializeObject(GetDebtorData(procedureId));
        }

        /// <summary>
        /// Builds an address from the debtor row of the given id; the flags Bd(), Be() and Bf()
        /// gate the subject, city and street values I, i and J.
        /// </summary>
        private static OBVEVO.Domain.CreditorMeetings.Member.MemberAddress GetVoteMemberPost(Guid procedureId)
        {
            log.WarnFormat("MeetingDataExport.GetVoteMemberPost() - Начало");

            OBVEVO.Domain.CreditorMeetings.Member.MemberAddress ma = new OBVEVO.Domain.CreditorMeetings.Member.MemberAddress();

            DebtorTable.DebtorRow di = DebtorRepository.LoadDebtorDefault(procedureId).A.FirstOrDefault();
            if (di != null)
            {
                ma.Index = StringTable.ao();

                // A set flag leaves that field untouched, and a missing debtor row leaves the
                // whole address empty apart from AddressString.
                if (!di.Bd())
                {
                    ma.Subject.Id = StringTable.LocalText511();
                    ma.Subject.Text = di.I;
                }
                if (!di.Be())
                {
                    ma.City.Id = StringTable.LocalText511();
                    ma.City.Text = di.i;
                }
                if (!di.Bf())
                {
                    ma.Street.Id = StringTable.LocalText511();
                    ma.Street.Text = di.J;
                }
            }
            ma.AddressString = ma.ToString();

            log.WarnFormat("MeetingDataExport.GetVoteMemberPost() - Окончание");

            return ma;
        }

        /// <summary>
        /// Same pattern as GetDebtorAddressJson, serializing the debtor-row address from
        /// GetVoteMemberPost with default settings.
        /// </summary>
        public static string GetDebtorAddressRecordJson(Guid procedureId)
        {
            log.WarnFormat("MeetingDataExport.GetDebtorAddressRecordJson() - Начало");
            log.WarnFormat("MeetingDataExport.GetDebtorAddressRecordJson() - Успешный конец");
            log.WarnFormat("MeetingDataExport.GetDebtorAddressRecordJson() - Окончание");

            return JsonConvert.SerializeObject(GetVoteMemberPost(procedureId));

        }

        /// <summary>
        /// Returns the debtor's name in nominative and genitive form; with no debtor row an empty
        /// DebtorNameCase is serialized.
        /// </summary>
        public static string GetDebtorNameCaseJson(Guid procId)
        {
            log.WarnFormat("MeetingDataExport.GetDebtorNameCaseJson() - Начало");

            OBVEVO.Domain.CreditorMeetings.Info.DebtorNameCase dnc = new OBVEVO.Domain.CreditorMeetings.Info.DebtorNameCase();

            DebtorTable.DebtorRow di = DebtorRepository.LoadDebtorDefault(procId).A.FirstOrDefault();

            if (di != null)
            {
                string genitive = string.Empty;
                // Individuals are declined by full-name parts from FioDeclensionFormatter, while
                // other debtors have their B value declined as a phrase.
                if (DebtorRepository.IsIndividualDebtor(di))
                {
                    genitive = DeclensionExtensions.DeclineFullName(FioDeclensionFormatter.DeclineFioInfo(di, null, null), OBVEVO.Domain.Declension.Padezh.Genitive);
                }
                else
                {
                    genitive = TextUtils.DeclinePhrase(di.B, OBVEVO.Domain.Declension.Padezh.Genitive);
                }
                dnc.Nominative = di.B;
                dnc.Genitive = genitive;
            }

            log.WarnFormat("MeetingDataExport.GetDebtorNameCaseJson() - Успешный конец");
            log.WarnFormat("MeetingDataExport.GetDebtorNameCaseJson() - Окончание");

            return JsonConvert.SerializeObject(dnc);
        }

        #endregion Creditor

        /// <summary>
        /// Maps each procedure row to its meetings' agendas, keyed by IdentifierValue4, and marks
        /// the one equal to meetingId as current.
        /// </summary>
        public static string GetProcedureAgendasJson(Guid procedureId, ProcedureStage procedureKind, Guid meetingId)
        {
            log.WarnFormat("MeetingDataExport.GetProcedureAgendasJson() - Начало");

            IDictionary<Guid, OBVEVO.Domain.CreditorMeetings.Agenda.ProcedureAgenda> ap = new Dictionary<Guid, OBVEVO.Domain.CreditorMeetings.Agenda.ProcedureAgenda>();

            Dictionary<Guid, List<DataSync.t.CreditorMeetingRow>> dictionary = null;
            try
            {
                ManagerProcedureDataSet cd = ProcedureService.LoadFiltered(procedureId, true, null);
                // Meetings of procedureKind are grouped by a, so each key holds every meeting row
                // of one procedure.
                dictionary = BulletinRepository.FetchByType(procedureKind).A
                                                  .GroupBy(m => m.a)
                                                  .ToDictionary(m => m.First().a, m => m.ToList());

                foreach (ManagerProcedureDataSet.ManagerProcedureRow dr in cd.A)
                {
                    List<DataSync.t.CreditorMeetingRow> dr2 = null;
                    // Procedure rows without meetings are left out of the result instead of
                    // getting an empty agenda.
                    dictionary.TryGetValue(dr.IdentifierValue4, out dr2);

                    if (dr2 != null && dr2.Count > 0)
                    {
                        OBVEVO.Domain.CreditorMeetings.Agenda.MeetingAgenda[] ma = dr2.Select(p =>
                        {
                            // Each meeting JSON in column C is deserialized and only its main
                            // questions are copied into ShortQuestion objects, with MeetingDate
                            // kept alongside.
                            var meeting = JsonConvert.DeserializeObject<OBVEVO.Domain.CreditorMeetings.Meeting>(p.C);
                            var questions = meeting.Questions.MainQuestions.Select(m => new OBVEVO.Domain.CreditorMeetings.Agenda.ShortQuestion
                            {
                                Answer = m.Answer,
                                BulletinType = m.BulletinType,
                                CreateType = m.CreateType,
                                Decision = m.Decision,
                                IsInAgenda = m.IsInAgenda,
                                IsVoteCountingMortgageCreditor = m.IsVoteCountingMortgageCreditor,
                                IsWithoutVote = m.IsWithoutVote,
                                Title = m.Title,
                                VoteCalculationType = m.VoteCalculationType,
                                WithoutVoteSelected = m.WithoutVoteSelected
                            }).ToArray();

                            return new OBVEVO.Domain.CreditorMeetings.Agenda.MeetingAgenda
                            {
                                Questions = questions,
                                MeetingDate = meeting.MeetingDate
                            };
                        }).ToArray();

                        // Dictionary.Add throws on a repeated IdentifierValue4, and that exception
                        // is wrapped by the catch below like any other failure.
                        ap.Add(dr.IdentifierValue4, new OBVEVO.Domain.CreditorMeetings.Agenda.ProcedureAgenda
                        {
                            ProcedureName= String.Format("{0}-{1}", dr.e, dr.E),
                            IsCurrent = (meetingId == dr.IdentifierValue4),
                            IsClosed = dr.FlagValue1,
                            MeetingAgenda = ma
                        }
                            );
                    }
                }
            }
            catch (Exception exc)
            {
                // Every exception in the loading and mapping, including JSON errors, reaches
                // callers as a DataAccessException carrying the original as inner exception.
                throw new DataAccessException(StringTable.Bke(), exc);

            }

            log.WarnFormat("MeetingDataExport.GetProcedureAgendasJson() - Попытка сериализации типизированной коллекции с данными по повестке собрания.");
            log.WarnFormat(StringTable.Bkf());
            log.WarnFormat("MeetingDataExport.GetProcedureAgendasJson() - Окончание");

            return JsonConvert.SerializeObject(ap, JsonSettings);
        }

        /// <summary>
        /// Returns the procedure's meetings as a dictionary from meeting key A to the deserialized
        /// meeting, using JsonSettings for dates.
        /// </summary>
        public static string GetMeetingsByIdJson(Guid procedureId)
        {
            log.WarnFormat("MeetingDataExport.GetMeetingsByIdJson() - Начало");

            try
            {
                // ToDictionary throws on a repeated A, and that is also wrapped as a
                // DataAccessException below.
                Dictionary<Guid, OBVEVO.Domain.CreditorMeetings.Meeting> dictionary = BulletinRepository.FetchByIdWithConnection(procedureId, null)
                    .A.ToDictionary(p => p.A, p => JsonConvert.DeserializeObject<OBVEVO.Domain.CreditorMeetings.Meeting>(p.C));

                log.WarnFormat("MeetingDataExport.GetMeetingsByIdJson() - Попытка сериализации типизированной коллекции с графиком проведения собраний.");
                log.WarnFormat(StringTable.Bkh());
                log.WarnFormat("MeetingDataExport.GetMeetingsByIdJson() - Окончание");

                return JsonConvert.SerializeObject(dictionary, JsonSettings);
            }
            catch (Exception ar)
            {
                throw new DataAccessException(StringTable.Bki(), ar);
            }
        }

        /// <summary>
        /// Returns the begin and end times from the first manager row, falling back to alz() and
        /// aMA() for missing values.
        /// </summary>
        public static string GetIntervalTimeJson(Guid procedureId)
        {
            log.WarnFormat("MeetingDataExport.GetIntervalTimeJson() - Начало");

            string start = StringTable.alz();
            string end = StringTable.aMA();

            ManagerDataSet oa = DebtorRepository2.B(procedureId);

            if (oa.Managers.aM > 0)
            {
                ManagerDataSet.ManagerRow da = oa.Managers[0];
                if (!da.IsColumn49Null())
                {
                    // ToShortTimeString formats with the current culture, so the text can differ
                    // between machines, while UpdateMeetingInterval parses with a fixed format and
                    // the invariant culture.
                    start = da.Column49.ToShortTimeString();
                }
                if (!da.IsColumn50Null())
                {
                    end = da.Column50.ToShortTimeString();
                }
            }

            OBVEVO.Domain.CreditorMeetings.IntervalTime it = new OBVEVO.Domain.CreditorMeetings.IntervalTime();

            it.Begin = start;
            it.End = end;

            log.WarnFormat("MeetingDataExport.GetIntervalTimeJson() - Успешный конец");
            log.WarnFormat("MeetingDataExport.GetIntervalTimeJson() - Окончание");

            return JsonConvert.SerializeObject(it);
        }

        public static string GetMeetingCountText(Guid p, Guid mId)
        {
            log.WarnFormat("MeetingDataExport.GetMeetingCountText() - Начало");

            int result = RecordRepository.LoadActiveById(p).A.k;

            log.WarnFormat("MeetingDataExport.GetMeetingCountText() - Успешный конец");
            log.WarnFormat("MeetingDataExport.GetMeetingCountText() - Окончание");

            return result.ToString();
        }

        /// <summary>
        /// Writes begin and end into Column49 and Column50 of the first manager row of mId and
        /// saves it; with no manager row nothing is written and no error is raised.
        /// </summary>
        public static void UpdateMeetingInterval(Guid mId, string begin, string end)
        {
            log.WarnFormat("MeetingDataExport.UpdateMeetingInterval() - Начало");

            ManagerDataSet oa = DebtorRepository2.B(mId);
            if (oa.Managers.aM > 0)
            {
                ManagerDataSet.ManagerRow da = oa.Managers[0];

                // begin is parsed first; if end then fails to match PF(), the FormatException
                // skips the save, so neither value is stored.
                da.Column49 = DateTime.ParseExact(begin, StringTable.PF(), System.Globalization.CultureInfo.InvariantCulture);
                da.Column50 = DateTime.ParseExact(end, StringTable.PF(), System.Globalization.CultureInfo.InvariantCulture);

                // The whole manager dataset is saved through DebtorRepository2.b after both
                // columns are set.
                DebtorRepository2.b(oa);
            }

            log.WarnFormat("MeetingDataExport.UpdateMeetingInterval() - Успешный конец");
            log.WarnFormat("MeetingDataExport.UpdateMeetingInterval() - Окончание");
        }

        /// <summary>
        /// Maps each hearing record of procCaseT to a Building with Id, Name and Address from A, C
        /// and e.
        /// </summary>
        public static string GetBuildingsJson(Guid procCaseT)
        {
            log.WarnFormat("MeetingDataExport.GetBuildingsJson() - Начало");

            HearingDataSet de = EntryStore.LoadByKey(procCaseT);

            List<OBVEVO.Domain.CreditorMeetings.Building> bl = new List<OBVEVO.Domain.CreditorMeetings.Building>();

            foreach (HearingDataSet.HearingRecord bd in de.A)
            {
                bl.Add(new OBVEVO.Domain.CreditorMeetings.Building
                {
                    Id = bd.A,
                    Name = bd.C,
                    Address = bd.e
                });
            }

            log.WarnFormat("MeetingDataExport.GetBuildingsJson() - Успешный конец");

            return JsonConvert.SerializeObject(bl);
        }

        /// <summary>
        /// Returns the integer that GetIntAtDate reports for mId at mD, as text formatted with the
        /// current culture.
        /// </summary>
        public static string GetMeetingCountByDateText(Guid p, Guid mId, DateTime mD)
        {
            log.WarnFormat("MeetingDataExport.GetMeetingCountByDateText() - Начало");

            int result = DataSetLoader2.GetIntAtDate(mId, mD, null);

            log.WarnFormat("MeetingDataExport.GetMeetingCountByDateText() - Успешный конец");
            log.WarnFormat("MeetingDataExport.GetMeetingCountByDateText() - Окончание");

            return result.ToString();
        }

        /// <summary>
        /// Document Ids excluded from templates in the main pass; a new list is returned each time
        /// so callers can add to it.
        /// </summary>
        private static IList<Guid> GetDebtorIds()
        {
            log.WarnFormat("MeetingDataExport.GetDebtorIds() - Начало");

            List<Guid> ret = new List<Guid>();

            ret.Add(CommonHelpers.GuidFromLong(423));
            ret.Add(CommonHelpers.GuidFromLong(428));
            ret.Add(CommonHelpers.GuidFromLong(478));
            ret.Add(CommonHelpers.GuidFromLong(479));
            ret.Add(CommonHelpers.GuidFromLong(431));
            ret.Add(CommonHelpers.GuidFromLong(432));
            ret.Add(CommonHelpers.GuidFromLong(425));
            ret.Add(CommonHelpers.GuidFromLong(10444));
            ret.Add(CommonHelpers.GuidFromLong(477));
            ret.Add(CommonHelpers.GuidFromLong(10581));
            ret.Add(CommonHelpers.GuidFromLong(10443));
            ret.Add(CommonHelpers.GuidFromLong(464));
            ret.Add(CommonHelpers.GuidFromLong(427));
            ret.Add(CommonHelpers.GuidFromLong(465));
            ret.Add(CommonHelpers.GuidFromLong(457));
            ret.Add(CommonHelpers.GuidFromLong(458));
            ret.Add(CommonHelpers.GuidFromLong(459));
            ret.Add(CommonHelpers.GuidFromLong(460));
            ret.Add(CommonHelpers.GuidFromLong(10509));
            ret.Add(CommonHelpers.GuidFromLong(10510));
            ret.Add(CommonHelpers.GuidFromLong(10511));
            ret.Add(CommonHelpers.GuidFromLong(470));
            ret.Add(CommonHelpers.GuidFromLong(10541));
            ret.Add(CommonHelpers.GuidFromLong(10542));
            ret.Add(CommonHelpers.GuidFromLong(10543));
            ret.Add(CommonHelpers.GuidFromLong(471));
            ret.Add(CommonHelpers.GuidFromLong(10524));
            ret.Add(CommonHelpers.GuidFromLong(10526));
            ret.Add(CommonHelpers.GuidFromLong(10528));
            ret.Add(CommonHelpers.GuidFromLong(10530));
            ret.Add(CommonHelpers.GuidFromLong(10532));
            ret.Add(CommonHelpers.GuidFromLong(10534));

            log.WarnFormat("MeetingDataExport.GetDebtorIds() - Окончание");

            return ret;
        }

        /// <summary>
        /// Document Ids excluded from the Stage1 pass of GetMeetingTemplatesJson; a new list is
        /// returned each time.
        /// </summary>
        private static IList<Guid> GetCreditorIds()
        {
            log.WarnFormat("MeetingDataExport.GetCreditorIds() - Начало");

            List<Guid> ret = new List<Guid>();

            ret.Add(CommonHelpers.GuidFromLong(476));
            ret.Add(CommonHelpers.GuidFromLong(475));
            ret.Add(CommonHelpers.GuidFromLong(10578));
            ret.Add(CommonHelpers.GuidFromLong(412));
            ret.Add(CommonHelpers.GuidFromLong(413));
            ret.Add(CommonHelpers.GuidFromLong(414));
            ret.Add(CommonHelpers.GuidFromLong(415));
            ret.Add(CommonHelpers.GuidFromLong(416));

            log.WarnFormat("MeetingDataExport.GetCreditorIds() - Окончание");

            return ret;
        }

        /// <summary>
        /// Copies a contact's address fields into a MemberAddress; alien selects the S, s, T and X
        /// fields instead of F, f, G and g, and AddressString is left for the caller to fill.
        /// </summary>
        public static OBVEVO.Domain.CreditorMeetings.Member.MemberAddress ToMemberAddress(BankContactCollection.ContactRow dr, bool alien = false)
        {
            OBVEVO.Domain.CreditorMeetings.Member.MemberAddress ma = new OBVEVO.Domain.CreditorMeetings.Member.MemberAddress
            {
                Subject = new OBVEVO.Domain.CreditorMeetings.Member.AddressField { Id = StringTable.LocalText511() },
                Area = new OBVEVO.Domain.CreditorMeetings.Member.AddressField(),
                City = new OBVEVO.Domain.CreditorMeetings.Member.AddressField { Id = StringTable.LocalText511() },
                Street = new OBVEVO.Domain.CreditorMeetings.Member.AddressField { Id = StringTable.LocalText511() },
                House = StringTable.ao(),
                Building = StringTable.ao(),
                Housing = StringTable.ao(),
                AddressString = StringTable.ao()
            };

            // Area is created empty and House, Building and Housing are set to ao(), so only
            // index, subject, city and street come from the contact.
            if (alien == true)
            {
                ma.Index = dr.S;
                ma.Subject.Text = dr.s;
                ma.City.Text = dr.T;
                ma.Street.Text = dr.X;
            }
            else
            {
                ma.Index = dr.F;
                ma.Subject.Text = dr.f;
                ma.City.Text = dr.G;
                ma.Street.Text = dr.g;
            }

            return ma;
        }

        #region VoteMAil

        /// <summary>
        /// Maps a contact to a VoteMember using its primary address fields and h as the full name.
        /// </summary>
        private static OBVEVO.Domain.CreditorMeetings.Member.VoteMember ParseVoteMember(BankContactCollection.ContactRow dr, bool isChecked, bool isRegistr, bool CanVote = false)
        {
            log.WarnFormat(StringTable.BkS());

            OBVEVO.Domain.CreditorMeetings.Member.MemberAddress ma = ToMemberAddress(dr);
            ma.AddressString = ma.ToString();

            string shortName;
            // The short name falls back to the full name h when Bv() is true or x is empty.
            if (dr.Bv() ||
                string.IsNullOrEmpty(dr.x))
            {
                shortName = dr.h;
            }
            else
            {
                shortName = dr.x;
            }

            // IsPerson is true when i has length 12 or the contact's group a is Person2.
            OBVEVO.Domain.CreditorMeetings.Member.VoteMember vm = new OBVEVO.Domain.CreditorMeetings.Member.VoteMember
            {
                Id = dr.A,
                FullName = dr.h,
                ShortName = shortName,
                Address = ma,
                Passport = new OBVEVO.Domain.CreditorMeetings.Member.MemberPassport
                {
                    Serial = dr.u,
                    Number = dr.V,
                    GivenBy = dr.v
                },
                IsChecked = isChecked,
                IsRegistred = isRegistr,
                CanVote = CanVote,
                IsPerson = dr.i.Length == 12 || dr.a == RecordHelper.GetEnumGuid(RecordHelper.CreditorGroup.Person2)
            };

            log.WarnFormat(StringTable.Bks());

            return vm;
        }

        #endregion VoteMAil

        /// <summary>
        /// Maps a contact to a CreditorMember with a copy of the given claim sum; cs must not be
        /// null.
        /// </summary>
        private static OBVEVO.Domain.CreditorMeetings.Member.CreditorMember ParseCreditorMember(BankContactCollection.ContactRow dr, string creditorType, bool canVote, OBVEVO.Domain.CreditorMeetings.Claim.ClaimSum cs, Guid[] jointId, bool isChecked = true)
        {
            log.WarnFormat(StringTable.BkT());

            OBVEVO.Domain.CreditorMeetings.Member.MemberAddress ma = ToMemberAddress(dr);
            ma.AddressString = ma.ToString();

            Regex rg = new Regex(StringTable.Bkt());
            // The full name starts from b and adds B and C, each after a d() separator, only when
            // they are non-empty and match the Bkt() pattern. Example: B matching and C not gives
            // b followed by d() and B.
            StringBuilder sb = new StringBuilder(dr.b);
            if (!String.IsNullOrEmpty(dr.B) && rg.IsMatch(dr.B))
            {
                sb.Append(StringTable.d() + dr.B);
            }
            if (!String.IsNullOrEmpty(dr.C) && rg.IsMatch(dr.C))
            {
                sb.Append(StringTable.d() + dr.C);
            }

            string shortName;
            if (dr.Bv()||
                string.IsNullOrEmpty(dr.x))
            {
                shortName = sb.ToString();
            }
            else
            {
                shortName = dr.x;
            }

            OBVEVO.Domain.CreditorMeetings.Member.CreditorMember em = new OBVEVO.Domain.CreditorMeetings.Member.CreditorMember
            {
                Id = dr.A,
                FullName = sb.ToString(),
                ShortName = shortName,
                Status = creditorType,
                Address = ma,
            };

            // A set Bp(), Bq() or Br() flag replaces the matching passport field with ao().
            em.Passport = new OBVEVO.Domain.CreditorMeetings.Member.MemberPassport
            {
                Serial = dr.Bp() ? StringTable.ao() : dr.u,
                Number = dr.Bq() ? StringTable.ao() : dr.V,
                GivenBy = dr.Br() ? StringTable.ao() : dr.v
            };
            em.IsChecked = isChecked;
            em.IsRegistred = false;
            em.IsPerson = dr.i.Length == 12 || dr.a == RecordHelper.GetEnumGuid(RecordHelper.CreditorGroup.Person2);
            em.CanVote = canVote;
            // The sum is copied into a new object, so MergeCreditorMembers can add to a member's
            // ClaimSum without changing the sum passed in here.
            em.ClaimSum = new OBVEVO.Domain.CreditorMeetings.Claim.ClaimSum()
            {
                Deposit = cs.Deposit,
                NotDeposit = cs.NotDeposit,
                NotAllVote = cs.NotAllVote
            };
            // An empty joint-Id array is stored as null, so JointClaimId is either null or
            // non-empty.
            em.JointClaimId = ((jointId != null) && (jointId.Length > 0)) ? jointId : null;

            log.WarnFormat(StringTable.BkU());

            return em;
        }

        /// <summary>
        /// Maps a claim row to a ClaimGroup keyed by its SupplierId, with a copy of the sum and
        /// blank representative and document fields.
        /// </summary>
        private static OBVEVO.Domain.CreditorMeetings.Claim.ClaimGroup ParseClaimGroup(CreditorRegistryDataSet.CreditorRegistryRow dr, bool canVote, OBVEVO.Domain.CreditorMeetings.Claim.ClaimSum cs, Guid[] jointId)
        {
            log.WarnFormat(StringTable.Bku());

            OBVEVO.Domain.CreditorMeetings.Claim.ClaimGroup em = new OBVEVO.Domain.CreditorMeetings.Claim.ClaimGroup
            {
                Id = dr.SupplierId,
                CanVote = canVote,
                IsRegistred = false,
                RepresentativeName = StringTable.ao(),
                Document = StringTable.ao()
            };
            em.ClaimSum = new OBVEVO.Domain.CreditorMeetings.Claim.ClaimSum()
            {
                Deposit = cs.Deposit,
                NotDeposit = cs.NotDeposit,
                NotAllVote = cs.NotAllVote
            };
            // Unlike JointClaimId in the member mappers, an empty array is kept as is here.
            em.CoCreditorIds = jointId;

            log.WarnFormat(StringTable.BkV());

            return em;
        }

        /// <summary>
        /// Overload without a sum: builds the same name, address and passport as the six-argument
        /// version but leaves ClaimSum unset and always sets IsChecked.
        /// </summary>
        private static OBVEVO.Domain.CreditorMeetings.Member.CreditorMember ParseCreditorMember(BankContactCollection.ContactRow dr, string creditorType, bool canVote, Guid[] jointId)
        {
            log.WarnFormat(StringTable.Bkv());

            OBVEVO.Domain.CreditorMeetings.Member.MemberAddress ma = ToMemberAddress(dr);
            ma.AddressString = ma.ToString();

            Regex rg = new Regex(StringTable.Bkt());
            StringBuilder sb = new StringBuilder(dr.b);
            if (!String.IsNullOrEmpty(dr.B) && rg.IsMatch(dr.B))
            {
                sb.Append(StringTable.d() + dr.B);
            }
            if (!String.IsNullOrEmpty(dr.C) && rg.IsMatch(dr.C))
            {
                sb.Append(StringTable.d() + dr.C);
            }

            string shortName;
            if (dr.Bv()||
                string.IsNullOrEmpty(dr.x))
            {
                shortName = sb.ToString();
            }
            else
            {
                shortName = dr.x;
            }

            OBVEVO.Domain.CreditorMeetings.Member.CreditorMember em = new OBVEVO.Domain.CreditorMeetings.Member.CreditorMember
            {
                Id = dr.A,
                FullName = sb.ToString(),
                ShortName = shortName,
                Status = creditorType,
                Address = ma,
            };

            em.Passport = new OBVEVO.Domain.CreditorMeetings.Member.MemberPassport
            {
                Serial = dr.Bp() ? StringTable.ao() : dr.u,
                Number = dr.Bq() ? StringTable.ao() : dr.V,
                GivenBy = dr.Br() ? StringTable.ao() : dr.v
            };
            em.IsChecked = true;
            em.IsRegistred = false;
            em.IsPerson = dr.i.Length == 12 || dr.a == RecordHelper.GetEnumGuid(RecordHelper.CreditorGroup.Person2);
            em.CanVote = canVote;
            em.JointClaimId = ((jointId != null) && (jointId.Length > 0)) ? jointId : null;

            log.WarnFormat(StringTable.BkW());

            return em;
        }

        /// <summary>
        /// Maps a contact to a NotifyMember, choosing between its two address field sets; a null
        /// contact gives null, which callers serialize as the literal null.
        /// </summary>
        private static OBVEVO.Domain.CreditorMeetings.Member.NotifyMember ParseNotifyMember(BankContactCollection.ContactRow dr, string creditorState, bool isChecked = true)
        {
            log.WarnFormat(StringTable.Bkw());

            // This null check is what lets the Get...NotifyJson methods pass a possibly missing
            // contact straight in.
            if (dr == null)
            {
                log.WarnFormat("MeetingDataExport.ParseNotifyMember() - Лицо не определено.");

                return null;
            }
            // By default the second field set is used as soon as any of s, S, T or X is filled.
            bool isAlien = !String.IsNullOrEmpty(dr.s) || !String.IsNullOrEmpty(dr.S) || !String.IsNullOrEmpty(dr.T) || !String.IsNullOrEmpty(dr.X);
            // For the BJq status the rule is reversed: the second set is used whenever any of f,
            // F, G or g is empty. Example: with F empty the address comes from S, s, T and X.
            if (creditorState == StringTable.BJq())
            {
                isAlien = String.IsNullOrEmpty(dr.f) || String.IsNullOrEmpty(dr.F) || String.IsNullOrEmpty(dr.G) || String.IsNullOrEmpty(dr.g);
            }

            OBVEVO.Domain.CreditorMeetings.Member.MemberAddress ma = ToMemberAddress(dr, isAlien);
            ma.AddressString = ma.ToString();

            // Name and short name are built exactly as in ParseCreditorMember.
            Regex rg = new Regex(StringTable.Bkt());
            StringBuilder sb = new StringBuilder(dr.b);
            if (!String.IsNullOrEmpty(dr.B) && rg.IsMatch(dr.B))
            {
                sb.Append(StringTable.d() + dr.B);
            }
            if (!String.IsNullOrEmpty(dr.C) && rg.IsMatch(dr.C))
            {
                sb.Append(StringTable.d() + dr.C);
            }

            string shortName;
            if (dr.Bv()||
                string.IsNullOrEmpty(dr.x))
            {
                shortName = sb.ToString();
            }
            else
            {
                shortName = dr.x;
            }

            OBVEVO.Domain.CreditorMeetings.Member.NotifyMember nm = new OBVEVO.Domain.CreditorMeetings.Member.NotifyMember();
            nm.Id = dr.A;
            nm.FullName = sb.ToString();
            nm.ShortName = shortName;
            nm.Status = creditorState;
            nm.Address = ma;
            nm.IsChecked = isChecked;

            log.WarnFormat("MeetingDataExport.ParseNotifyMember() - Окончание");

            return nm;
        }

        /// <summary>
        /// Maps a representative record to a RepresentativeMember whose address holds only the text
        /// e and whose passport is parsed from D.
        /// </summary>
        private static OBVEVO.Domain.CreditorMeetings.Member.RepresentativeMember ParseRepresentativeMember(CreditorRegistry.F.erd dm)
        {
            log.WarnFormat("MeetingDataExport.ParseRepresentativeMember() - Начало");


            var ma = new OBVEVO.Domain.CreditorMeetings.Member.MemberAddress
            {
                AddressString = dm.e
            };

            // ParsePassport always returns three entries, so the indexes below are in range.
            string[] passport = ParsePassport(dm.D);

            string serial = passport[0];
            string number = passport[1];
            string givenBy = passport[2];

            OBVEVO.Domain.CreditorMeetings.Member.RepresentativeMember rm = new OBVEVO.Domain.CreditorMeetings.Member.RepresentativeMember
            {
                Id = dm.A,
                FullName = dm.B,
                ShortName = dm.B,
                Status = EnumTitles.GetTitle((CreditorRole)dm.C),
                Address = ma,
            };

            rm.Passport = new OBVEVO.Domain.CreditorMeetings.Member.MemberPassport
            {
                Serial = serial,
                Number = number,
                GivenBy = givenBy
            };
            rm.Document = dm.b;
            rm.IsChecked = true;
            // Every representative is marked as a person and as checked, and Status is the title
            // of C cast to CreditorRole.
            rm.IsPerson = true;

            log.WarnFormat("MeetingDataExport.ParseRepresentativeMember() - Окончание");

            return rm;
        }
    }
}
