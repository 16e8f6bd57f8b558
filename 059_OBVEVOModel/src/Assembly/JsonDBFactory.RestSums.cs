/*
 * Computes remaining claim sums for creditors and claim groups from a CreditorRegistryDS and turns
 * them into list entries for meeting and notification JSON. AddCreditorsToList calls
 * CalculateCreditorRestSum for each contact, and AddCoCreditorsToNotificationList calls
 * CalculateClaimGroupRestSum for each claim group. Both resolve the top-level procedure first and
 * pass "is it the DebtRestructuring type" as the voting-dialog flag. The resulting ClaimSum
 * decides whether an entry is added and whether it counts as a full vote.
 * ConvertContactsToVoteMembers maps contact rows to VoteMember separately. Each method writes
 * start and finish messages to log.
 */
using log4net;
using Newtonsoft.Json;
using OBVEVO.Common;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using static OBVEVO.Data.ContactDS;
using OBVEVO.Domain.CreditorMeetings.Claim;
using OBVEVO.Domain.CreditorMeetings.Member;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
namespace OBVEVO.Model.Assembly
{
    public static partial class JsonDBFactory
    {
        /// <summary>
        /// Returns null when the contact has no matching registries, or when neither part produced
        /// a sum. Otherwise NotDeposit carries the part-1 (or meeting) sum and Deposit carries the
        /// part-2 sum.
        /// </summary>
        private static ClaimSum CalculateCreditorRestSum(Guid procedureId, ContactRow contactRow, DateTime dateForCalculation, byte calcType, CreditorRegistryDS creditorRegistryDS, bool isVotingDialog = false)
        {
            log.WarnFormat("JsonDBFactory начали выполнение GetCreditorRestSum");
            // With calcType 100 only registries flagged _selected_for_operation are taken; any
            // other type takes registries whose to_calculation column is null.
            var registries = calcType == 100 
                ? creditorRegistryDS.CreditorRegistry.Where(r => r.contact_id == contactRow.contact_id && r._selected_for_operation).ToList() 
                : creditorRegistryDS.CreditorRegistry.Where(r => r.contact_id == contactRow.contact_id && r.IsToCalculationNull()).ToList();
            var claims = new List<CreditorRegistryDS.CreditorClaimRow>();
            if (registries.Count == 0) //В реестрах нет включенных и не историчных в расчет требований
            {
                log.WarnFormat("JsonDBFactory закончили выполнение GetClaimGroupRestSum");
                return null;
            }
            decimal? sumRestInCalcTypePart1 = null;
            decimal? sumRestInCalcTypePart2 = null;
            var isNoteVote = false;
            if (calcType == 100) //Собрание
            {
                // The claims list keeps growing across registries, so each iteration's flags and
                // sums cover the claims of every registry seen so far, and the sum from the last
                // qualifying registry is the one returned.
                foreach (var registry in registries)
                {
                    claims.AddRange(creditorRegistryDS.CreditorClaim.Where(c => c.registry_id == registry.registry_id).ToList());
                    // This call sets _is_hist on the accumulated claims for dateForCalculation;
                    // the next lines depend on those flags.
                    CreditorClaimBO.CalculateIsHistoryForBuilding(claims, dateForCalculation, procedureId, creditorRegistryDS);

                    // A registry counts as historical only when it has included claims and all of
                    // them are historical; with no included claims it is treated as current.
                    var includedClaims = claims.Where(x => x.include).ToList();
                    if (includedClaims.Any())
                        registry._is_hist = includedClaims.Where(x => !x._is_hist).ToList().Count == 0;
                    else
                        registry._is_hist = false;

                    if (!registry._is_hist)
                    {
                        var currentClaims = claims.Where(c => c.include).ToList();
                        if (currentClaims.Any())
                        {
                            sumRestInCalcTypePart1 = currentClaims.Sum(c => c.building_sum);
                        }
                    }
                }
            }
            else //КО или ОСД
            {
                // Claims are split by _part: part 1 feeds NotDeposit and part 2 feeds Deposit;
                // claims with any other _part value are ignored here.
                foreach (var registry in registries)
                {
                    claims.AddRange(creditorRegistryDS.CreditorClaim.Where(c => c.registry_id == registry.registry_id).ToList());
                    const byte FIRST_PART = 1;
                    const byte SECOND_PART = 2;
                    var claimsInFirstPart = claims.Where(x => x._part == FIRST_PART).ToList();
                    // The Any() check is on the unfiltered part, so if every claim is filtered out
                    // below the sum becomes 0 rather than staying null. A 0 result still yields a
                    // ClaimSum.
                    if (claimsInFirstPart.Any())
                    {
                        if (isVotingDialog)
                        {
                            if (claimsInFirstPart.Count(x => x.claim_is_note_vote && x._voted != 1) > 0)
                                isNoteVote = true;

                            // Example: part-1 claims of 1000 (note vote, _voted 0) and 500 (not
                            // note vote) give a sum of 500 and set isNoteVote.
                            sumRestInCalcTypePart1 = claimsInFirstPart.Where(x => !x.claim_is_note_vote || x._voted == 1).Sum(c => c._sum_rest);
                        }
                        else
                        {
                            sumRestInCalcTypePart1 = claimsInFirstPart.Sum(c => c._sum_rest);
                        }
                    }
                    var claimsInSecondPart = claims.Where(x => x._part == SECOND_PART).ToList();
                    if (claimsInSecondPart.Any())
                    {
                        if (isVotingDialog)
                        {
                            if (claimsInSecondPart.Count(x => x.claim_is_note_vote) > 0)
                                isNoteVote = true;

                            // In the voting dialog, part 2 counts only claims with _voted equal to
                            // 1. Any note-vote claim in part 2 sets isNoteVote, whether or not it
                            // has voted.
                            sumRestInCalcTypePart2 = claimsInSecondPart.Where(x => x._voted == 1).Sum(c => c._sum_rest);
                        }
                        else
                        {
                            // Outside the dialog, part 2 leaves out claims marked _non_voting,
                            // while part 1 above sums all of its claims.
                            sumRestInCalcTypePart2 = claimsInSecondPart.Where(x => !x._non_voting).Sum(c => c._sum_rest);
                        }
                    }
                }
            }

            if (sumRestInCalcTypePart1 != null || sumRestInCalcTypePart2 != null)
            {
                log.WarnFormat("JsonDBFactory закончили выполнение GetCreditorRestSum");
                return new ClaimSum
                {
                    NotDeposit = sumRestInCalcTypePart1,
                    Deposit = sumRestInCalcTypePart2,
                    NotAllVote = isNoteVote
                };
            }
            log.WarnFormat("JsonDBFactory закончили выполнение GetCreditorRestSum");
            return null;
        }

        /// <summary>
        /// Works on one claim row that stands for a whole group. Part 1 maps to Deposit here and
        /// other parts map to NotDeposit, the reverse of the per-creditor method.
        /// </summary>
        private static ClaimSum CalculateClaimGroupRestSum(CreditorRegistryDS.CreditorClaimRow claimGroup, DateTime dateForCalculation, bool isVotingDialog = false)
        {
            log.WarnFormat("JsonDBFactory начали выполнение GetClaimGroupRestSum");
            decimal? sumRestInCalcType1 = null;
            decimal? sumRestInCalcType2 = null;
            var isNoteVote = false;

            // Excluded groups get an empty ClaimSum, not null. That covers groups that are not
            // included, groups that are current but have an exclude date, and groups with a
            // non-zero status. Its null sums and false flag make the caller skip it just as it
            // skips null.
            if (!claimGroup.include || ((!claimGroup._is_hist && !claimGroup.Isexclude_dateNull()) || claimGroup.status != 0))
            {
                log.WarnFormat("JsonDBFactory закончили выполнение GetClaimGroupRestSum");
                return new ClaimSum();
            }

            // For _queue 100 the building sum is used only when the group has no history rows up
            // to dateForCalculation. Otherwise both sums stay null and the method returns null.
            if (claimGroup._queue == 100)
            {
                var dataSet = new CreditorRegistryDS();
                CreditorClaimHistoryBO.GetListHistoryForGroupClaimsByGroupId(claimGroup.claim_group_id, dateForCalculation, dataSet);
                if (dataSet.CreditorClaimHistory.Count == 0)
                {
                    sumRestInCalcType1 = claimGroup.building_sum;
                }
            }
            else
            {
                if (claimGroup._part == 1)
                {
                    if (isVotingDialog)
                    {
                        // A part-1 note-vote group that is not marked _non_voting counts as not
                        // fully voted, with a zero sum. Outside the dialog, _non_voting groups get
                        // no sum at all.
                        if (claimGroup.claim_is_note_vote && !claimGroup._non_voting)
                        {
                            isNoteVote = true;
                            sumRestInCalcType2 = 0;
                        }
                        else
                        {
                            sumRestInCalcType2 = claimGroup._sum_rest;
                        }
                    }
                    else if (!claimGroup._non_voting)
                    {
                        sumRestInCalcType2 = claimGroup._sum_rest;
                    }
                }
                else
                {
                    if (isVotingDialog)
                    {
                        if (claimGroup.claim_is_note_vote)
                        {
                            isNoteVote = true;
                            sumRestInCalcType1 = 0;
                        }
                        else
                        {
                            sumRestInCalcType1 = claimGroup._sum_rest;
                        }
                    }
                    else
                    {
                        sumRestInCalcType1 = claimGroup._sum_rest;
                    }
                }
            }

            // isNoteVote alone is enough to return a ClaimSum, so a note-vote group with both sums
            // at 0 still reaches the full-vote check in the caller.
            if (sumRestInCalcType1 != null || sumRestInCalcType2 != null || isNoteVote)
            {
                log.WarnFormat("JsonDBFactory закончили выполнение GetClaimGroupRestSum");
                return new ClaimSum
                {
                    NotDeposit = sumRestInCalcType1,
                    Deposit = sumRestInCalcType2,
                    NotAllVote = isNoteVote
                };
            }
            log.WarnFormat("JsonDBFactory закончили выполнение GetClaimGroupRestSum");
            return null;
        }

        /// <summary>
        /// Выборка списка кредиторов из json-полей в виде коллекции VoteMember
        /// </summary>
        /// <param name="contactRows"></param>
        /// <param name="isEditMode">Используется для скрытия некоторых кредиторов при работе со списками проголосовавших и не проголосовавших</param>
        /// <param name="ignoreMeetingState">
        /// Нужно только для выдачи кредиторов на окне "Изменение кредиторов"
        /// Поскольку класс включает в себя RowFilter, который отбрасывает кредиторов при условии что одновременно IsEditMode и MeetingId is Empty,
        /// то существуют случаи что нужные записи отбрасываются, хотя должны остаться. Поэтому это исключение дополнительно
        /// </param>
        private static IEnumerable<VoteMember> ConvertContactsToVoteMembers(IEnumerable<ContactRow> contactRows, bool isEditMode, bool ignoreMeetingState)
        {
            log.WarnFormat("JsonDBFactory начали выполнение GetContactListForJson");
            // Select is deferred: the projection runs each time the result is enumerated, after
            // the finish message has already been logged.
            var result = contactRows.Select(cr => new VoteMember
            {
                EditMode = isEditMode,
                IgnoreMeetingState = ignoreMeetingState,
                Id = cr._contact_id,
                ContactName = cr.Isname_gNull() || string.IsNullOrEmpty(cr.name_g.Trim()) ? cr.name.Trim() : $"{cr.name.Trim()} {cr.name_g.Trim()}",
                TypePerson = cr.type_person,
                IsLiveWell = cr.is_live_well,
                UseOrgName = cr.use_org_name,
                BornDate = cr.Isborn_dateNull() ? (DateTime?)null : cr.born_date,
                GenderSex = cr.Isgender_sexNull() ? (bool?)null : cr.gender_sex,
                LegalAdress = cr.Islegal_adressNull() ? null : cr.legal_adress,
                ActualAdress = cr.Isactual_adressNull() ? null : cr.actual_adress,
                PostAdress = cr.Ispost_adressNull() ? null : cr.post_adress,
                BankRekv = cr.Isbank_rekvNull() ? null : cr.bank_rekv,
                PassportName = cr.Ispassport_nameNull() ? null : cr.passport_name,
                PassportSeries = cr.Ispassport_seriesNull() ? null : cr.passport_series,
                PassportNumber = cr.Ispassport_numberNull() ? null : cr.passport_number,
                PassportDate = cr.Ispassport_dateNull() ? (DateTime?)null : cr.passport_date,
                PassportCodeDivision = cr.Ispassport_code_divisionNull() ? null : cr.passport_code_division,
                PassportIssued = cr.Ispassport_issuedNull() ? null : cr.passport_issued,
                VotMeeting = cr.Isvot_meetingNull() ? null : cr.vot_meeting,
                VotRealEmail = cr.Isvot_real_emailNull() ? null : cr.vot_real_email,
                VotRepr = cr.Isvot_reprNull() ? null : cr.vot_repr,
                VotReprName = cr.Isvot_repr_nameNull() ? null : cr.vot_repr_name,
                VotReprLink = cr.Isvot_repr_linkNull() ? null : cr.vot_repr_link,
                VotInn = cr.Isvot_innNull() ? null : cr.vot_inn,
                VotSnils = cr.Isvot_snilsNull() ? null : cr.vot_snils,
                VotOgrn = cr.Isvot_ogrnNull() ? null : cr.vot_ogrn,
                OsnExtId = cr.Isosn_ext_idNull() ? null : cr.osn_ext_id,
                OsnRepresentitiveName = cr.Isosn_rep_fio_nameNull() ? "" : cr.osn_rep_fio_name,
                OsnRepresentitiveNameG = cr.Isosn_rep_fio_name_gNull() ? "" : cr.osn_rep_fio_name_g,
                OsnIsGroupManagement = cr.Isosn_is_group_mngNull() ? (bool?)null : cr.osn_is_group_mng,
                OsnIsOwnerUd = cr.Isosn_is_owner_udNull() ? (bool?)null : cr.osn_is_owner_ud,
                OsnIsPartOwner = cr.Isosn_is_part_ownerNull() ? (bool?)null : cr.osn_is_part_owner,
                OsnReprLink = cr.Isosn_repr_linkNull() ? null : cr.osn_repr_link,
                OsnRepresentitiveOrgName = cr.Isosn_rep_org_nameNull() ? "" : cr.osn_rep_org_name,
                OsnRepresentivePhone = cr.Isphone_repr_phoneNull() ? null : cr.phone_repr_phone,
                OsnRepresentiveEmail = cr.Isemail_repr_emailNull() ? null : cr.email_repr_email,
                OsnIsAdvocate = cr.Isosn_is_advocateNull() ? (byte?)null : cr.osn_is_advocate,
                OsnCity = cr.Isosn_cityNull() ? "" : cr.osn_city,
                OsnGuid = cr.Isosn_guidNull() ? (Guid?)null : cr.osn_guid
            });
            log.WarnFormat("JsonDBFactory закончили выполнение GetContactListForJson");
            return result;
        }

        /// <summary>
        /// Appends a CreditorMember for each contact in contacts that is not already in creditors.
        /// Calling it again with another table therefore never duplicates a contact id.
        /// </summary>
        private static void AddCreditorsToList(ContactDS.ContactDataTable contacts, List<CreditorMember> creditors, string message, Guid procId, DateTime currentDate, byte calcType, CreditorRegistryDS creditorRegistryDS)
        {
            log.WarnFormat("JsonDBFactory начали выполнение AddCreditorsToList");
            // Only claims with a non-zero _part are searched for vote-common links below.
            var claims = creditorRegistryDS.CreditorClaim.Where(x => x._part != 0).ToList();

            // GetByManProcId must return at least one ManagerProcedure row, or indexing [0]
            // throws.
            var manProcId = ManagerProcedureBO.GetByManProcId(procId).ManagerProcedure[0].procedure_id;
            var parentProcId = ManagerProcedureBO.DefineParentId(manProcId);
            // An empty parent id means the procedure is itself the top level, so its own id is
            // compared with the DebtRestructuring guid.
            if (parentProcId == Guid.Empty)
                parentProcId = manProcId;
            var parentProcIsPretrialSettlement = parentProcId == DBCommon.GetGuid(DBCommon.ManagerProcedureType.DebtRestructuring);

            foreach (ContactRow row in contacts.Rows)
            {
                if (creditors.Any(x => x.Id == row.contact_id))
                    continue;

                // The DebtRestructuring result is passed as isVotingDialog, so the voted and
                // note-vote filtering applies only to those procedures.
                var ct = CalculateCreditorRestSum(procId, row, currentDate, calcType, creditorRegistryDS, parentProcIsPretrialSettlement);

                // Collects claim_guid of each claim whose votcommon_guid equals this contact's id.
                // Such links keep the contact in the list even with no sums.
                var votCommonGuid = claims.Where(x => !x.Isvotcommon_guidNull() && x.votcommon_guid == row.contact_id).Select(x => x.claim_guid).ToArray();

                // A contact is skipped only when three things hold: both sums are null or zero,
                // NotAllVote is false, and it has no vote-common claims. E.g. sums 0 and null with
                // NotAllVote false and no links are skipped.
                if ((ct == null || ((ct.NotDeposit ?? 0) == 0 && (ct.Deposit ?? 0) == 0)) && (ct == null || !ct.NotAllVote) && votCommonGuid.Length == 0)
                    continue;

                // A contact kept only for its vote-common links gets an empty ClaimSum, so
                // ConstructContactModel always receives a non-null sum.
                if (ct == null)
                    ct = new ClaimSum();

                var isFullVote = true;
                if (parentProcIsPretrialSettlement && ct.NotAllVote)
                {
                    // With NotAllVote set, a vote is partial when each sum is 0 or null and at
                    // least one is exactly 0. E.g. NotDeposit 0 and Deposit null give false, while
                    // NotDeposit 1500 and Deposit 0 give true.
                    if (ct.NotDeposit == 0 && ct.Deposit == null)
                        isFullVote = false; 
                    else if (ct.NotDeposit == null && ct.Deposit == 0)
                        isFullVote = false;
                    else if (ct.NotDeposit == 0 && ct.Deposit == 0)
                        isFullVote = false;
                    else
                        isFullVote = true;
                }

                creditors.Add(ConstructContactModel(row, message, isFullVote, ct, votCommonGuid, true));
            }
            log.WarnFormat("JsonDBFactory закончили выполнение AddCreditorsToList");
        }

        /// <summary>
        /// Appends one ClaimGroup per claim_group_id found among claims with a non-zero _part,
        /// using the group's first claim for the sums.
        /// </summary>
        private static void AddCoCreditorsToNotificationList(List<ClaimGroup> claims, DateTime currentDate, CreditorRegistryDS creditorRegistryDS, Guid procId)
        {
            log.WarnFormat("JsonDBFactory начали выполнение AddGroupClaimsToList");

            // ToList runs the filter once before grouping, so each group is an in-memory set of
            // claim rows.
            var factInfo = creditorRegistryDS.CreditorClaim
                .Where(x => x._part != 0)
                .ToList()
                .GroupBy(c => c.claim_group_id);


            var manProcId = ManagerProcedureBO.GetByManProcId(procId).ManagerProcedure[0].procedure_id;
            var parentProcId = ManagerProcedureBO.DefineParentId(manProcId);
            if (parentProcId == Guid.Empty)
                parentProcId = manProcId;
            var parentProcIsPretrialSettlement = parentProcId == DBCommon.GetGuid(DBCommon.ManagerProcedureType.DebtRestructuring);

            foreach (var claimInfo in factInfo)
            {
                // The vote-common ids are gathered from every claim in the group, not just from
                // the first row.
                var voteCommonIds = claimInfo.Select(x => x.votcommon_guid);
                var row = claimInfo.First();

                var ct = CalculateClaimGroupRestSum(row, currentDate, parentProcIsPretrialSettlement);
                // Groups are skipped when the sum is null, or when both sums are zero or null and
                // NotAllVote is false. This also drops the empty ClaimSum returned for excluded
                // groups.
                if (ct == null || ((ct.NotDeposit ?? 0) == 0 && (ct.Deposit ?? 0) == 0 && 
                    !ct.NotAllVote))
                    continue;


                var isFullVote = true;
                // Unlike AddCreditorsToList, the partial-vote check here runs whenever NotAllVote
                // is set, without testing the DebtRestructuring flag again. NotAllVote can only be
                // true when that flag was passed as the voting-dialog argument.
                if (ct.NotAllVote)
                {
                    if (ct.NotDeposit == 0 && ct.Deposit == null)
                        isFullVote = false;
                    else if (ct.NotDeposit == null && ct.Deposit == 0)
                        isFullVote = false;
                    else if (ct.NotDeposit == 0 && ct.Deposit == 0)
                        isFullVote = false;
                    else
                        isFullVote = true;
                }

                claims.Add(ConstructClaimGroupModel(row, isFullVote, ct, voteCommonIds.ToArray()));
            }
            log.WarnFormat("JsonDBFactory закончили выполнение AddGroupClaimsToList");
        }
    }
}
