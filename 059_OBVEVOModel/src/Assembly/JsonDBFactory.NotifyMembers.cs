/*
 * Builds lists of contacts to notify about, or admit to, a creditor meeting, and returns them as
 * JSON. The two public entry points load a building's registry, claims and claim history into
 * CreditorRegistryDS instances. They then pass contact tables through the Add helpers, which
 * append a contact only if its Id is not yet in the shared list and either its remaining claim sum
 * is non-zero or AddCoCreditorsToNotificationList reported it as a co-creditor. The first helper
 * to add a contact wins, so the order of calls decides which status a contact gets. Worker helpers
 * first create and save Person contacts for workers that lack one, then add them like any other
 * Person contact.
 */
using log4net;
using Newtonsoft.Json;
using OBVEVO.Common.CS.DataMap;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using OBVEVO.Domain.CreditorMeetings;
using OBVEVO.Domain.CreditorMeetings.Claim;
using OBVEVO.Domain.CreditorMeetings.Member;
using OBVEVO.Model.Assembly;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Linq.Expressions;
using System.Runtime.CompilerServices;
using System.Runtime.ExceptionServices;

namespace OBVEVO.Model.Assembly
{
    public static partial class JsonDBFactory
    {
        /// <summary>
        /// Appends to coCreditorIds the contacts of each note-vote claim group whose rest sum has a
        /// non-zero NotDeposit or Deposit part, or has NotAllVote set. The list is added to, never
        /// cleared, and a contact already in it is not added twice. For example, if claim X has
        /// rows for contacts A and B, and the rest sum for its first row is NotDeposit 0, Deposit
        /// 5, then both A and B are appended.
        /// </summary>
        static void AddCoCreditorsToNotificationList(List<Guid> coCreditorIds, DateTime assemblyDate, CreditorRegistryDS creditorRegistryDS, Guid manProcId)
        {
            log.WarnFormat("JsonDBFactory начали выполнение AddCoCreditorsToNotificationList", Array.Empty<object>());
            // Only claims flagged claim_is_note_vote are considered. They are grouped by claim_id so
            // that one claim shared by several co-creditors is evaluated once for the whole group.
            var notAllVoteIds = creditorRegistryDS.CreditorClaim
               .Where(x => x.claim_is_note_vote == true)
               .ToList()
               .GroupBy(x => x.claim_id);
            // Takes the procedure type from the first ManagerProcedure row, so the lookup must
            // return at least one row for manProcId.
            var manProcType = ManagerProcedureBO.GetByManProcId(manProcId).ManagerProcedure[0].procedure_id;
            // A type with no parent comes back as Guid.Empty and then stands as its own parent.
            // Because of this, both a top-level DebtRestructuring type and any child of it set the
            // flag below.
            var manProcTypeParentId = ManagerProcedureBO.DefineParentId(manProcType);
            if (manProcTypeParentId == Guid.Empty)
            {
                manProcTypeParentId = manProcType;
            }
            var isMeetingStartController = manProcTypeParentId == DBCommon.GetGuid(DBCommon.ManagerProcedureType.DebtRestructuring);
            foreach (IGrouping<Guid, CreditorRegistryDS.CreditorClaimRow> notAllVoteIdInClaim in notAllVoteIds)
            {
                var contact_idsInAllVote = notAllVoteIdInClaim.Select(x => x.contact_id);
                // Only the group's first row is passed in, and its result is treated as the sum
                // for the whole group and all of its contacts.
                var claimSum = CalculateClaimGroupRestSum(notAllVoteIdInClaim.First(), assemblyDate, isMeetingStartController);
                // A null result skips the group, so its contacts are not added here. They can
                // still be added by the caller's own rest-sum check.
                if (claimSum != null)
                {
                    if (claimSum.NotDeposit.GetValueOrDefault() != 0M || claimSum.Deposit.GetValueOrDefault() != 0M || claimSum.NotAllVote == true)
                    {
                        foreach (var party in contact_idsInAllVote)
                        {
                            if (!coCreditorIds.Contains(party))
                            {
                                coCreditorIds.Add(party);
                            }
                        }
                    }
                }
            }
            log.WarnFormat("JsonDBFactory закончили выполнение AddCoCreditorsToNotificationList", Array.Empty<object>());
        }
        /// <summary>
        /// Fills notifyMembers from a contact table. It first builds the co-creditor list from the
        /// same registry data. Then, for each contact not yet present, it computes the rest sum for
        /// the given queue part and adds the contact with the given status and flag true if any
        /// part is non-zero, NotAllVote is set, or the contact is a co-creditor.
        /// </summary>
        static void AddCreditorsToList(ContactDS.ContactDataTable contacts, List<NotifyMember> notifyMembers, string status, Guid manProcId, DateTime assemblyDate, byte queuePart, CreditorRegistryDS creditorRegistryDS)
        {
            log.WarnFormat("JsonDBFactory начали выполнение AddCreditorsToListForNotification", Array.Empty<object>());
            List<Guid> list = new List<Guid>();
            AddCoCreditorsToNotificationList(list, assemblyDate, creditorRegistryDS, manProcId);
            // The procedure-type resolution from AddCoCreditorsToNotificationList is repeated
            // here, because that method does not return its flag.
            var manProcType = ManagerProcedureBO.GetByManProcId(manProcId).ManagerProcedure[0].procedure_id;
            var manProcTypeParentId = ManagerProcedureBO.DefineParentId(manProcType);
            if (manProcTypeParentId == Guid.Empty)
            {
                manProcTypeParentId = manProcType;
            }
            var isMeetingStart = manProcTypeParentId == DBCommon.GetGuid(DBCommon.ManagerProcedureType.DebtRestructuring);
            foreach (ContactDS.ContactRow row in contacts.Rows)
            {
                // The duplicate check scans the whole list for each contact. A contact that is
                // already present keeps its earlier entry and status.
                if (!notifyMembers.Any(x => x.Id == row.contact_id))
                {
                    var claimSum = CalculateCreditorRestSum(manProcId, row, assemblyDate, queuePart, creditorRegistryDS, isMeetingStart);
                    // Being in the co-creditor list is enough on its own, even when claimSum is
                    // null or all zero.
                    if ((claimSum != null && (claimSum.NotDeposit.GetValueOrDefault() != 0M || claimSum.Deposit.GetValueOrDefault() != 0M || claimSum.NotAllVote == true)) || list.Contains(row.contact_id))
                    {
                        notifyMembers.Add(ConstructNotifyModel(row, status, true));
                    }
                }
            }
            log.WarnFormat("JsonDBFactory закончили выполнение AddCreditorsToListForNotification", Array.Empty<object>());
        }

        /// <summary>
        /// Uses addedIds, not a scan of members, to skip duplicates. The caller must pass an
        /// addedIds that matches what is already in members, or contacts may be added twice. No
        /// claim sums are checked here.
        /// </summary>
        static void AddWorkersCreditorsToListForNotification(ContactDS.ContactDataTable contacts, List<Guid> addedIds, List<object> members, string status, Guid manProcId, DateTime assemblyDate, byte queuePart, CreditorRegistryDS creditorRegistryDS)
        {
            log.WarnFormat("JsonDBFactory начали выполнение AddWorkersCreditorsToListForNotification", Array.Empty<object>());
            foreach (ContactDS.ContactRow row in contacts.Rows)
            {
                if (addedIds.IndexOf(row.contact_id) != -1)
                {
                    continue;
                }
                // Only contacts of the Person type count as workers. Any other type is
                // skipped, and it is not recorded in addedIds.
                if (row.type_id.Equals(DBCommon.GetGuid(DBCommon.ContactType.Person)))
                {
                    members.Add(ConstructNotifyModel(row, status, true));
                    addedIds.Add(row.contact_id);
                }
            }
            log.WarnFormat("JsonDBFactory закончили выполнение AddWorkersCreditorsToListForNotification", Array.Empty<object>());
        }

        /// <summary>
        /// Adds every Person contact of the dataset that is not yet in notifyMembers, with flag
        /// true. Unlike the creditor helpers, it does no claim-sum check.
        /// </summary>
        static void AddWorkersToListForMembers(ContactDS contactDS, List<NotifyMember> notifyMembers, string status)
        {
            log.WarnFormat("JsonDBFactory начали выполнение AddWorkersToListForNotification", Array.Empty<object>());
            foreach (ContactDS.ContactRow current in contactDS.Contact)
            {
                if (!notifyMembers.Any(x => x.Id == current.contact_id))
                {
                    if (current.type_id.Equals(DBCommon.GetGuid(DBCommon.ContactType.Person)))
                    {
                        notifyMembers.Add(ConstructNotifyModel(current, status, true));
                    }
                }
            }
            log.WarnFormat("JsonDBFactory закончили выполнение AddWorkersToListForNotification", Array.Empty<object>());
        }

        /// <summary>
        /// Workers that already have a contact_id are looked up and added at once. Workers without
        /// one get a new contact row in a local ContactDS. After the loop, the new contacts are
        /// created, the worker rows (now holding their new contact_id) are saved, and the new
        /// contacts are added to the list.
        /// </summary>
        static void AddWorkersToContactDsAndToListForMembers(WorkerDS workerDS, ContactDS contacts, List<NotifyMember> notifyMembers, string status)
        {
            log.WarnFormat("JsonDBFactory начали выполнение AddWorkersToContactDsAndToListForNotifications", Array.Empty<object>());
            var contactDS = new ContactDS();
            foreach (WorkerDS.WorkerRow current in workerDS.Worker)
            {
                if (current.Iscontact_idNull())
                {
                    CreateWorkerContactToDB(current, contactDS);
                    continue;
                }
                // Makes one ContactBO lookup for each linked worker.
                AddWorkersToListForMembers(ContactBO.GetById(current.contact_id), notifyMembers, status);
            }
            // If every worker already had a contact, nothing is created or saved, and the workers
            // were all handled inside the loop.
            if (contactDS.Contact.Count > 0)
            {
                ContactBO.Create(contactDS);
                WorkerBO.Update(workerDS);
                AddWorkersToListForMembers(contactDS, notifyMembers, status);
            }
            log.WarnFormat("JsonDBFactory закончили выполнение AddWorkersToContactDsAndToListForNotifications", Array.Empty<object>());
        }
        /// <summary>
        /// Builds a Person contact from the worker's name parts and links the two by a new Guid. It
        /// only changes in-memory rows. Nothing is stored until the caller runs ContactBO.Create
        /// and WorkerBO.Update.
        /// </summary>
        static void CreateWorkerContactToDB(WorkerDS.WorkerRow worker, ContactDS contactDS)
        {
            log.WarnFormat("JsonDBFactory начали выполнение CreateWorkerContactToDB", Array.Empty<object>());
            ContactDS.ContactRow contactRow = ContactBO.NewContactRow(contactDS);
            // The type is set to Person so that the AddWorkersToListForMembers filter picks
            // these new contacts up.
            contactRow.type_id = DBCommon.GetGuid(DBCommon.ContactType.Person);
            contactRow.lastname = worker.lastname;
            contactRow.firstname = worker.firstname;
            contactRow.middlename = worker.middlename;
            // The same Guid is written to both the contact and the worker row, and this is what
            // links the worker to the contact once both are saved.
            var num = Guid.NewGuid();
            contactRow.contact_id = num;
            worker.contact_id = num;
            contactDS.Contact.AddContactRow(contactRow);
            log.WarnFormat("JsonDBFactory закончили выполнение CreateWorkerContactToDB", Array.Empty<object>());
        }
        /// <summary>
        /// Does the same as the NotifyMember overload, with the branches in reverse order, and adds
        /// its entries to a CreditorMember list.
        /// </summary>
        static void AddWorkersToContactDsAndToListForMembers(WorkerDS workerDS, ContactDS contacts, List<CreditorMember> creditorMembers, string status)
        {
            log.WarnFormat("JsonDBFactory начали выполнение AddWorkersToContactDsAndToListForMembers", Array.Empty<object>());
            var contactDS = new ContactDS();
            foreach (WorkerDS.WorkerRow current in workerDS.Worker)
            {
                if (!current.Iscontact_idNull())
                {
                    AddWorkersToListForMembers(ContactBO.GetById(current.contact_id), creditorMembers, status);
                    continue;
                }
                CreateWorkerContactToDB(current, contactDS);
            }
            if (contactDS.Contact.Count > 0)
            {
                ContactBO.Create(contactDS);
                WorkerBO.Update(workerDS);
                AddWorkersToListForMembers(contactDS, creditorMembers, status);
            }
            log.WarnFormat("JsonDBFactory закончили выполнение AddWorkersToContactDsAndToListForMembers", Array.Empty<object>());
        }
        /// <summary>
        /// Same filter as the NotifyMember overload, but builds entries with
        /// ConstructWorkerContactModel, passing null as its last argument.
        /// </summary>
        static void AddWorkersToListForMembers(ContactDS contactDS, List<CreditorMember> creditorMembers, string status)
        {
            log.WarnFormat("JsonDBFactory начали выполнение AddWorkersToListForMembers", Array.Empty<object>());
            foreach (var row in contactDS.Contact)
            {
                if (!creditorMembers.Any(x => x.Id == row.contact_id))
                {
                    if (row.type_id.Equals(DBCommon.GetGuid(DBCommon.ContactType.Person)))
                    {
                        creditorMembers.Add(ConstructWorkerContactModel(row, status, true, null));
                    }
                }
            }
            log.WarnFormat("JsonDBFactory закончили выполнение AddWorkersToListForMembers", Array.Empty<object>());
        }
        /// <summary>
        /// Builds the notification list in three phases that share one notifyMembers list. First
        /// come building participants: each registry row of the building that has claims adds its
        /// contacts under the УчастникСтроительства status. Next come queue-part 10 contacts, and
        /// last queue-part 3 contacts, both under the КонкурсныйКредитор status. A contact added in
        /// an earlier phase keeps that phase's status.
        /// </summary>
        public static string GetBuilderCreditorsForNotification(Guid manProcId, Guid building_id, DateTime assemblyDate)
        {
            log.WarnFormat("JsonDBFactory начали выполнение GetBuilderCreditorsForNotification", Array.Empty<object>());
            var statusPerson = CodeAndDescriptionAttribute.GetDescription(StatusRepr.КонкурсныйКредитор);
            var notifyMembers = new List<NotifyMember>();
            var creditorRegistryDS = new CreditorRegistryDS();
            // The claims, the registry rows for this building and the claim history all go into
            // one dataset, which the first phase reads.
            CreditorClaimBO.GetListBuildings(manProcId, creditorRegistryDS, null, false);
            CreditorRegistryBO.GetListBuildingsByBuildingsId(manProcId, building_id, creditorRegistryDS);
            CreditorClaimHistoryBO.GetListByManprocId(creditorRegistryDS, manProcId);

            var creditors = ContactBO.GetCreditorsByBuildingId(building_id);

            foreach (var (reestrRow, indexReestrRow) in creditorRegistryDS.CreditorRegistry.Select((value, index) => (value, index)))
            {
                // Contact rows of the building's creditors that match this registry row. If the
                // list is empty, the helper adds nothing.
                var contactRows = creditors.Contact.Where(x => x.contact_id == reestrRow.contact_id).ToList();

                decimal? sumByClaim = null;
                // Registry rows with no claims are skipped. Otherwise the claim sums are totalled;
                // for example, claims of 100 and 250 give 350.
                var claims = creditorRegistryDS.CreditorClaim.Where(x => x.registry_id == reestrRow.registry_id);
                if (claims.Any())
                {
                    sumByClaim = claims.Sum(x => x.claim_sum);
                    AddBuildersCreditorsForMembers(contactRows, notifyMembers, CodeAndDescriptionAttribute.GetDescription(StatusRepr.УчастникСтроительства), manProcId, sumByClaim, creditorRegistryDS, assemblyDate);
                }
            }

            var queuePart10 = (byte)10;
            var queuePart1 = (byte)1;
            var queuePart2 = (byte)2;
            var queuePart3 = (byte)3;
            // GetIncludedByQueuePartAndDate is called with each first argument, 1 and 2, combined
            // with queue part 10 here, and later with queue part 3.
            var personListPart1Buildings = CreditorRegistryBO.GetIncludedByQueuePartAndDate(manProcId, assemblyDate, queuePart1, queuePart10);
            var personListPart2Buildings = CreditorRegistryBO.GetIncludedByQueuePartAndDate(manProcId, assemblyDate, queuePart2, queuePart10);
            var creditorRegistryBuildingsDS = new CreditorRegistryDS();
            CreditorRegistryBO.GetAllForBuildingAssembly(manProcId, creditorRegistryBuildingsDS, true);
            CreditorClaimBO.GetListIncludedByManProcId(creditorRegistryBuildingsDS, assemblyDate, manProcId);
            // Claim history is loaded into creditorRegistryBuildingsDS only here, and both later
            // phases read it.
            CreditorClaimHistoryBO.GetListByManprocId(creditorRegistryBuildingsDS, manProcId);

            // The part-2 list is handled before the part-1 list. A contact in both lists is first
            // checked against the part-2 data, and part 1 can still add it if that check fails.
            AddBuildersCreditorsForNotification(personListPart2Buildings, notifyMembers, statusPerson, manProcId, assemblyDate, queuePart10, creditorRegistryBuildingsDS);
            AddBuildersCreditorsForNotification(personListPart1Buildings, notifyMembers, statusPerson, manProcId, assemblyDate, queuePart10, creditorRegistryBuildingsDS);

            var personListPart1 = CreditorRegistryBO.GetIncludedByQueuePartAndDate(manProcId, assemblyDate, queuePart1, queuePart3);
            var personListPart2 = CreditorRegistryBO.GetIncludedByQueuePartAndDate(manProcId, assemblyDate, queuePart2, queuePart3);

            // Before the queue-part 3 pass, the registry and included claims are loaded again into
            // the same dataset.
            CreditorRegistryBO.GetAllForBuildingAssembly(manProcId, creditorRegistryBuildingsDS, true);
            CreditorClaimBO.GetListIncludedByManProcId(creditorRegistryBuildingsDS, assemblyDate, manProcId);

            AddBuildersCreditorsForNotification(personListPart2, notifyMembers, statusPerson, manProcId, assemblyDate, queuePart3, creditorRegistryBuildingsDS);
            AddBuildersCreditorsForNotification(personListPart1, notifyMembers, statusPerson, manProcId, assemblyDate, queuePart3, creditorRegistryBuildingsDS);

            log.WarnFormat("JsonDBFactory закончили выполнение GetBuilderCreditorsForNotification", Array.Empty<object>());

            log.WarnFormat("AssemblyController закончили выполнение GetBuilderCreditorsForMembers", Array.Empty<object>());

            // Serialized with Json.NET default settings. An empty list gives an empty JSON array.
            return JsonConvert.SerializeObject(notifyMembers);
        }

        /// <summary>
        /// Works like AddCreditorsToList, with three differences: it always passes false for the
        /// DebtRestructuring flag, it ignores NotAllVote, and it adds entries with flag false.
        /// Co-creditor membership still adds a contact on its own.
        /// </summary>
        static void AddBuildersCreditorsForNotification(ContactDS.ContactDataTable contacts, List<NotifyMember> notifyMembers, string status, Guid manProcId, DateTime assemblyDate, byte queuePart, CreditorRegistryDS creditorRegistryDS)
        {
            log.WarnFormat("JsonDBFactory начали выполнение AddBuildersCreditorsForNotification", Array.Empty<object>());
            List<Guid> list = new List<Guid>();
            AddCoCreditorsToNotificationList(list, assemblyDate, creditorRegistryDS, manProcId);
            foreach (ContactDS.ContactRow row in contacts.Rows)
            {
                if (!notifyMembers.Any(x => x.Id == row.contact_id))
                {
                    var claimSum = CalculateCreditorRestSum(manProcId, row, assemblyDate, queuePart, creditorRegistryDS, false);
                    if ((claimSum != null && (claimSum.NotDeposit.GetValueOrDefault() != 0M || claimSum.Deposit.GetValueOrDefault() != 0M)) || list.Contains(row.contact_id))
                    {
                        notifyMembers.Add(ConstructNotifyModel(row, status, false));
                    }
                }
            }
            log.WarnFormat("JsonDBFactory закончили выполнение AddBuildersCreditorsForNotification", Array.Empty<object>());
        }

        /// <summary>
        /// Runs the same three phases as GetBuilderCreditorsForNotification, but into a
        /// CreditorMember list. Building participants here get the КонкурсныйКредитор status. The
        /// queue passes read creditorRegistryDSBuildings, which is filled with history first and
        /// then with the registry and included claims.
        /// </summary>
        public static string GetBuilderCreditorsForMembers(Guid manProcId, Guid building_id, DateTime assemblyDate)
        {
            log.WarnFormat("JsonDBFactory начали выполнение GetBuilderCreditorsForMembers", Array.Empty<object>());
            var statusPerson = CodeAndDescriptionAttribute.GetDescription(StatusRepr.КонкурсныйКредитор);
            var statusOrganization = CodeAndDescriptionAttribute.GetDescription(StatusRepr.УчастникСтроительства);
            var queuePart10 = (byte)10;
            var queuePart1 = (byte)1;
            var queuePart2 = (byte)2;
            var queuePart3 = (byte)3;
            var creditorRegistryDSBuildings = new CreditorRegistryDS();
            var creditorRegistryDS = new CreditorRegistryDS();
            CreditorRegistryBO.GetIncludedBuildingByDate(manProcId, assemblyDate);
            CreditorClaimHistoryBO.GetListByManprocId(creditorRegistryDSBuildings, manProcId);

            var creditorMembersForBuildings = new List<CreditorMember>();
            // The first phase's dataset gets history, the building claims and the building's
            // registry rows, in the same way as in the notification method.
            CreditorClaimHistoryBO.GetListByManprocId(creditorRegistryDS, manProcId);
            CreditorClaimBO.GetListBuildings(manProcId, creditorRegistryDS, null, false);
            CreditorRegistryBO.GetListBuildingsByBuildingsId(manProcId, building_id, creditorRegistryDS);
            var creditors = ContactBO.GetCreditorsByBuildingId(building_id);

            foreach (var (reestrRow, indexReestrRow) in creditorRegistryDS.CreditorRegistry.Select((value, index) => (value, index)))
            {
                var contactRows = creditors.Contact.Where(x => x.contact_id == reestrRow.contact_id).ToList();

                decimal? claimSum = null;
                var claims = creditorRegistryDS.CreditorClaim.Where(x => x.registry_id == reestrRow.registry_id);
                if (claims.Any())
                {
                    claimSum = claims.Sum(x => x.claim_sum);
                    // The summed claim is passed on with the matching contact rows, as in the
                    // notification method.
                    AddBuildersCreditorsForMembers(contactRows, creditorMembersForBuildings, statusPerson, manProcId, claimSum, creditorRegistryDS, assemblyDate);
                }
            }

            var personListPart1Buildings = CreditorRegistryBO.GetIncludedByQueuePartAndDate(manProcId, assemblyDate, queuePart1, queuePart10);
            var personListPart2Buildings = CreditorRegistryBO.GetIncludedByQueuePartAndDate(manProcId, assemblyDate, queuePart2, queuePart10);

            // This dataset is loaded once and is shared by both the queue-part 10 and queue-part 3
            // passes.
            CreditorRegistryBO.GetAllForBuildingAssembly(manProcId, creditorRegistryDSBuildings, true);
            CreditorClaimBO.GetListIncludedByManProcId(creditorRegistryDSBuildings, assemblyDate, manProcId);

            AddBuildersCreditorsForNotification(personListPart2Buildings, creditorMembersForBuildings, statusPerson, manProcId, assemblyDate, queuePart10, creditorRegistryDSBuildings);
            AddBuildersCreditorsForNotification(personListPart1Buildings, creditorMembersForBuildings, statusPerson, manProcId, assemblyDate, queuePart10, creditorRegistryDSBuildings);

            var personListPart1 = CreditorRegistryBO.GetIncludedByQueuePartAndDate(manProcId, assemblyDate, queuePart1, queuePart3);
            var personListPart2 = CreditorRegistryBO.GetIncludedByQueuePartAndDate(manProcId, assemblyDate, queuePart2, queuePart3);

            // Part 2 before part 1 again, so the same rule applies: the first list that qualifies
            // a contact adds it.
            AddBuildersCreditorsForNotification(personListPart2, creditorMembersForBuildings, statusPerson, manProcId, assemblyDate, queuePart3, creditorRegistryDSBuildings);
            AddBuildersCreditorsForNotification(personListPart1, creditorMembersForBuildings, statusPerson, manProcId, assemblyDate, queuePart3, creditorRegistryDSBuildings);

            log.WarnFormat("JsonDBFactory закончили выполнение GetBuilderCreditorsForMembers", Array.Empty<object>());

            log.WarnFormat("AssemblyController закончили выполнение GetBuilderCreditorsForMembers", Array.Empty<object>());

            // Returns every entry added across the three phases, serialized with Json.NET.
            return JsonConvert.SerializeObject(creditorMembersForBuildings);
        }
        /// <summary>
        /// Adds building contacts whose rest sum, computed by GetBuilderCreditorRestSum, has a
        /// non-zero Deposit or NotDeposit part, or that appear as co-creditors. The co-creditor
        /// list is rebuilt on each call, which means once for each registry row that has claims.
        /// </summary>
        static void AddBuildersCreditorsForMembers(List<ContactDS.ContactRow> contactRows, List<NotifyMember> notifyMembers, string status, Guid manProcId, decimal? sumByClaim, CreditorRegistryDS creditorRegistryDS, DateTime assemblyDate)
        {
            log.WarnFormat("JsonDBFactory начали выполнение AddBuildersCreditorsToListForNotification", Array.Empty<object>());
            var list = new List<Guid>();
            AddCoCreditorsToNotificationList(list, assemblyDate, creditorRegistryDS, manProcId);
            foreach (var row in contactRows)
            {
                if (!notifyMembers.Any((NotifyMember x) => x.Id == row.contact_id))
                {
                    // The value 100 is passed in the queue-part position. NotAllVote is not
                    // checked here, unlike in AddCreditorsToList.
                    var claimSum = GetBuilderCreditorRestSum(manProcId, row, assemblyDate, 100, creditorRegistryDS);
                    if ((claimSum != null && (claimSum.NotDeposit.GetValueOrDefault() != 0M || claimSum.Deposit.GetValueOrDefault() != 0M)) || list.Contains(row.contact_id))
                    {
                        notifyMembers.Add(ConstructNotifyModel(row, status, true));
                    }
                }
            }
            log.WarnFormat("JsonDBFactory закончили выполнение AddBuildersCreditorsToListForNotification", Array.Empty<object>());
        }

    }
}
