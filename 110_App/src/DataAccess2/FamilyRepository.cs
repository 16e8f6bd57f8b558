/*
 * Wraps a RecordRepository tied to one procedure GUID and maps its typed data sets to VotingRecord
 * and OrderBook objects. Each person has a header row (EntityRecord), link rows (PersonLinkTable)
 * that fill ClaimIds, and detail rows (DetailDataSet) that fill VoteIndices. A JSON list of
 * SubsidiaryInfo stored for the procedure is read, totalled and rewritten as one string. OrderBook
 * methods also open ControlPersonRepository and DependentRepository on the same connection to
 * attach the matching objects. UpdateEntity compares stored link and detail rows with the object's
 * id lists and saves the header and both tables in one call.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using Newtonsoft.Json;
using App.Messages;
using App.Exposure;

namespace DataAccess2
{
    public class FamilyRepository
    {
        private readonly RecordRepository recordRepository;
        private readonly Guid procedureId;

        public FamilyRepository(IDbConnection conn, Guid procedureId)
        {
         
            this.recordRepository = new RecordRepository(conn);
            this.procedureId = procedureId;
        }

        public Money2 LoadSummary()
        {
            return this.recordRepository.LoadSummary(this.procedureId);
        }

        /// <summary>
        /// Quantity counts every entry, but Amount sums only entries with a value: entries 100,
        /// null and 50 give Amount 150 and Quantity 3. A null or empty stored string gives zero for
        /// both.
        /// </summary>
        public Money2 CalculateSummary()
        {
            var asList = this.recordRepository.GetNameById(this.procedureId);
            var result = new Money2 { Amount = decimal.Zero, Quantity = 0 };
            if (!string.IsNullOrEmpty(asList))
            {
                var subsidiaries = JsonConvert.DeserializeObject<List<OBVEVO.Domain.Procedures.SubsidiaryInfo>>(asList);
                foreach (var subsidiaryInfo in subsidiaries)
                {
                    if (subsidiaryInfo.СуммаТребований.HasValue)
                    {
                        result.Amount += subsidiaryInfo.СуммаТребований.Value;
                    }

                    result.Quantity++;
                }
            }

            return result;
        }

        public IList<VotingRecord> GetEntities()
        {
            var persons = new Dictionary<int, VotingRecord>();
            this.FillPersons(this.procedureId, persons);
            return persons.Values.ToList();
        }

        /// <summary>
        /// Builds the OrderBook id lists the same way as GetEntities, then swaps ids for objects.
        /// OrderBook's own Ordinal and VoteIndices take the matched objects, while the casts to
        /// VotingRecord reach the int id lists.
        /// </summary>
        public IList<OrderBook> GetLinkedMembers()
        {
            var incompletePersons = new Dictionary<int, OrderBook>();
            this.FillPersons(this.procedureId, incompletePersons);
            var da = new ControlPersonRepository(this.recordRepository.GetConnection(), this.procedureId);
            // ToDictionary throws if two persons share a Number, or, at the next step, if two
            // shipments share a ParcelCount.
            var workSheetsCrdits = da.GetPersons().ToDictionary(t => t.Number, t => t);
            // Creating a DependentRepository also runs its constructor's load of all customers.
            var idm = new DependentRepository(this.recordRepository.GetConnection(), this.procedureId);
            var movableCrditors = idm.GetRelations().ToDictionary(t => t.ParcelCount, t => t);

            // For each person, ids that match an object are attached and ids with no match are
            // dropped from the id list, so the ids left over always have an attached object.
            foreach (var person in incompletePersons.Values)
            {
                var unreachedCreditors = new List<int>();
                foreach (var workSheetsCreditorId in ((VotingRecord)person).VoteIndices)
                {
                    if (workSheetsCrdits.ContainsKey(workSheetsCreditorId))
                    {
                        person.Ordinal.Add(workSheetsCrdits[workSheetsCreditorId]);
                    }
                    else
                    {
                        // Unmatched ids are collected and removed after the loop, because removing
                        // from a list while enumerating it throws.
                        unreachedCreditors.Add(workSheetsCreditorId);
                    }
                }

                foreach (var unreachedCreditorId in unreachedCreditors)
                {
                    ((VotingRecord)person).VoteIndices.Remove(unreachedCreditorId);
                }

                // The list is emptied so the second pass, over ClaimIds, can reuse it.
                unreachedCreditors.Clear();

                foreach (var movedCreditorId in ((VotingRecord)person).ClaimIds)
                {
                    if (movableCrditors.ContainsKey(movedCreditorId))
                    {
                        person.VoteIndices.Add(movableCrditors[movedCreditorId]);
                    }
                    else
                    {
                        unreachedCreditors.Add(movedCreditorId);
                    }
                }

                foreach (var unreachedCreditorId in unreachedCreditors)
                {
                    ((VotingRecord)person).ClaimIds.Remove(unreachedCreditorId);
                }
            }

            return incompletePersons.Values.ToList();
        }

        /// <summary>
        /// Merges header rows by Id: rows (Id 5, VoteIndex 2) and (Id 5, VoteIndex 7) give one
        /// person 5 with VoteIndices [2, 7]. Link rows are then added to ClaimIds, but only for
        /// persons found among the header rows.
        /// </summary>
        private void FillPersons<TPerson>(Guid procedureId, Dictionary<int, TPerson> persons) where TPerson : VotingRecord
        {
            foreach (EntityRecord.EntityRow subsidiary in this.recordRepository.LoadDetails(procedureId).Entities)
            {
                var person = Activator.CreateInstance<TPerson>();
                if (persons.ContainsKey(subsidiary.Id))
                {
                    person = persons[subsidiary.Id];
                }
                else
                {
                    person = this.CreatePerson<TPerson>(subsidiary);

                    // CreatePerson sets Ordinal to subsidiary.Id, so this key matches the
                    // ContainsKey check above.
                    persons.Add(person.Ordinal, person);
                }

                person.VoteIndices.Add(subsidiary.VoteIndex);
            }

            foreach (PersonLinkTable.PersonLinkRow foreignSubs in this.recordRepository.LoadEntries(procedureId).Links)
            {
                // Links whose PersonId has no header row in this procedure are skipped.
                if (persons.ContainsKey(foreignSubs.PersonId))
                {
                    var id = foreignSubs.PersonId;
                    persons[id].ClaimIds.Add(foreignSubs.LinkedId);
                }
            }
        }

        public IList<OBVEVO.Domain.Procedures.SubsidiaryInfo> GetSubsidiaries()
        {
            var asList = this.recordRepository.GetNameById(this.procedureId);
            // A null or empty stored string gives an empty list rather than null.
            if (!string.IsNullOrEmpty(asList))
            {
                return JsonConvert.DeserializeObject<List<OBVEVO.Domain.Procedures.SubsidiaryInfo>>(asList);
            }

            return new List<OBVEVO.Domain.Procedures.SubsidiaryInfo>();
        }

        public void SaveSubsidiaries(IList<OBVEVO.Domain.Procedures.SubsidiaryInfo> subsidiaryInfos)
        {
            // Replaces the whole stored list, so entries left out of subsidiaryInfos are lost.
            var asList = JsonConvert.SerializeObject(subsidiaryInfos);
            this.recordRepository.UpdateName(this.procedureId, asList);
        }

        public VotingRecord GetEntity(MeetingRecord creditor)
        {
            // Nothing is read from storage; the record is built only from the creditor's Number.
            return this.CreateFromCreditor(creditor);
        }

        public void AddEntity(VotingRecord person)
        {
            // New id is the current count plus one: with 4 stored records the new one gets 5. It
            // replaces the Ordinal that ToEntityRecord copied onto the header row.
            var newId = this.recordRepository.CountAll() + 1;
            var csInfo = this.ToEntityRecord(person);
            csInfo.Entities[0].Id = newId;

            var foreign = this.CreateLinkTable(newId, person.ClaimIds);
            // Link and detail rows carry the same new id as the header, and all three tables go to
            // SaveAll together.
            var details = this.CreateDetailDataSet(newId, person.VoteIndices);

            this.recordRepository.SaveAll(csInfo, foreign, details);
        }


        public void UpdateEntity(VotingRecord person)
        {
            var personId = person.Ordinal;
            var csInfo = this.ToEntityRecord(person);
            // The stored ids are copied into arrays before any row is added or deleted. The Where
            // queries below are lazy, so comparing against these snapshots keeps newly added rows
            // from being counted as stored. Example: stored links [1, 2] and ClaimIds [2, 3] add 3
            // and delete 1.
            var ifaceSlave = this.recordRepository.LoadEntriesByKey(personId);
            var idst = ifaceSlave.Links.Select(v => v.LinkedId).ToArray();
            var liquidator = this.recordRepository.LoadDetailById(personId);
            var presents = liquidator.Details.Select(v => v.LinkedId).ToArray();
            // Вычисляем новых ИПС
            var newForSlave = person.ClaimIds.Where(v => !idst.Contains(v));
            // Добавили новых ИПС
            this.AddLinks(ifaceSlave, person.Ordinal, newForSlave);
            // Вычисляем удаленных ИПС
            var deletedForSlave = idst.Where(v => !person.ClaimIds.Contains(v));
            // Удалили ИПС
            this.DeleteLinks(ifaceSlave, deletedForSlave);
          
            // Вычисляем новых ОС
            var newLiq = person.VoteIndices.Where(v => !presents.Contains(v));
            // Добавили новых ОС
            this.AddDetails(liquidator, personId, newLiq);

            // Вычисляем удаленных ОС
            var deletedLiq = presents.Where(v => !person.VoteIndices.Contains(v));
            // Удалили ОС
            this.DeleteDetails(liquidator, deletedLiq);

            // The tables now hold added rows plus rows marked for deletion, and SaveEverything
            // gets them together with the rebuilt header.
            this.recordRepository.SaveEverything(csInfo, ifaceSlave, liquidator);
        }

        public void DeleteEntity(int subsidiaryId)
        {
            this.recordRepository.DeleteEntry(subsidiaryId);
        }

        /// <summary>
        /// Returns null when no header row exists; otherwise ClaimIds come from link rows and
        /// VoteIndices from detail rows.
        /// </summary>
        public VotingRecord FindEntity(int subsidiaryId)
        {
            var csInfo = this.recordRepository.LoadHeaderById(subsidiaryId);
            if (csInfo.Entities.Count > 0)
            {
                var person = this.CreatePerson<VotingRecord>(csInfo.Entities[0]);

                var ifaceSlave = this.recordRepository.LoadEntriesByKey(subsidiaryId);
                var liquidator = this.recordRepository.LoadDetailById(subsidiaryId);

                this.FillClaimIds(person, ifaceSlave);

                this.FillVoteIndices(person, liquidator);

                return person;
            }

            return null;
        }

        public OrderBook FindLinkedMember(int subsidiaryId)
        {
            var csInfo = this.recordRepository.LoadHeaderById(subsidiaryId);
            if (csInfo.Entities.Count > 0)
            {
                var person = this.CreatePerson<OrderBook>(csInfo.Entities[0]);
                var da = new DependentRepository(this.recordRepository.GetConnection(), this.procedureId);
                // Shipments go into OrderBook's object list, and their ParcelCount values go into
                // the VotingRecord ClaimIds.
                var redemptionPlans = da.GetRelationsOf(subsidiaryId);
                foreach (var redemptionPlanInfo in redemptionPlans)
                {
                    person.VoteIndices.Add(redemptionPlanInfo);
                    ((VotingRecord)person).ClaimIds.Add(redemptionPlanInfo.ParcelCount);
                }

                var da1 = new ControlPersonRepository(this.recordRepository.GetConnection(), this.procedureId);
                // Persons go into OrderBook's Ordinal collection, and their Number values go into
                // the VotingRecord VoteIndices.
                var liquidityPlans = da1.GetPersonsForRecord(subsidiaryId);
                foreach (var liquidityPlanInfo in liquidityPlans)
                {
                    person.Ordinal.Add(liquidityPlanInfo);
                    ((VotingRecord)person).VoteIndices.Add(liquidityPlanInfo.Number);
                }

                return person;
            }

            return null;
        }

        /// <summary>
        /// Nullable columns are read only when not null, because typed getters throw on DBNull;
        /// otherwise Amount and the dates keep their defaults.
        /// </summary>
        private TPerson CreatePerson<TPerson>(EntityRecord.EntityRow subscription) where TPerson : VotingRecord
        {
            var person = Activator.CreateInstance<TPerson>();
            person.Ordinal = subscription.Id;
            if (!subscription.IsAmountNull())
            {
                person.Amount = subscription.Amount;
            }

            person.Note = subscription.Note;

            if (!subscription.IsStartDateNull())
            {
                person.StartDate = subscription.StartDate;
            }

            if (!subscription.IsEndDateNull())
            {
                person.EndDate = subscription.EndDate;
            }

            return person;
        }

        private VotingRecord CreateFromCreditor(MeetingRecord creditor)
        {
            // Ordinal is -1 rather than a stored id, and VoteIndices holds only the creditor's
            // Number.
            var person = new VotingRecord
            {
                Ordinal = -1,
                VoteIndices = new List<int> { creditor.Number },
                Amount = null,
                Note = string.Empty,
                StartDate = null,
                EndDate = null,
            };

            return person;
        }

        /// <summary>
        /// Builds a one-row header table from the person; a null Amount or date leaves its column
        /// unassigned.
        /// </summary>
        private EntityRecord ToEntityRecord(VotingRecord person)
        {
            var csInfo = new EntityRecord();
            var cs1 = csInfo.Entities.NewEntitiesRow();
            cs1.Id = person.Ordinal;
            if (person.Amount.HasValue)
            {
                cs1.Amount = person.Amount.Value;
            }

            cs1.Note = person.Note;
            if (person.StartDate.HasValue)
            {
                cs1.StartDate = person.StartDate.Value;
            }

            if (person.EndDate.HasValue)
            {
                cs1.EndDate = person.EndDate.Value;
            }

            csInfo.Entities.AddEntitiesRow(cs1);
            return csInfo;
        }

        /// <summary>
        /// One row per id, all with the same PersonId; an empty sequence gives an empty table.
        /// </summary>
        private PersonLinkTable CreateLinkTable(int subsidiaryId, IEnumerable<int> ids)
        {
            var result = new PersonLinkTable();
            foreach (var id in ids)
            {
                var row = result.Links.NewLinksRow();
                row.PersonId = subsidiaryId;
                row.LinkedId = id;
                result.Links.AddLinksRow(row);
            }

            return result;
        }

        private DetailDataSet CreateDetailDataSet(int subsidiaryId, IEnumerable<int> requisites)
        {
            var result = new DetailDataSet();
            foreach (var id in requisites)
            {
                var row = result.Details.NewDetailsRow();
                row.PersonId = subsidiaryId;
                row.LinkedId = id;
                result.Details.AddDetailsRow(row);
            }

            return result;
        }

        private void AddLinks(PersonLinkTable memo, int subsidiaryId, IEnumerable<int> ids)
        {


            foreach (var id in ids)
            {
                var row = memo.Links.NewLinksRow();
                row.PersonId = subsidiaryId;
                row.LinkedId = id;
                memo.Links.AddLinksRow(row);
            }
        }

        /// <summary>
        /// For rows loaded unchanged, Delete only marks them as deleted and keeps them in the
        /// collection, so the index loop stays valid and the save step sees them as deletions.
        /// </summary>
        private void DeleteLinks(PersonLinkTable memo, IEnumerable<int> ids)
        {
            for (int index = 0; index < memo.Links.Count; index++)
            {
                var row = memo.Links[index];
                if (ids.Contains(row.LinkedId))
                {
                    row.Delete();
                }
            }
        }

        private void AddDetails(DetailDataSet design, int subsidiaryId, IEnumerable<int> ids)
        {
            foreach (var id in ids)
            {
                var memo = design.Details.NewDetailsRow();
                memo.PersonId = subsidiaryId;
                memo.LinkedId = id;
                design.Details.AddDetailsRow(memo);
            }
        }

        private void DeleteDetails(DetailDataSet memo, IEnumerable<int> ids)
        {
            for (int index = 0; index < memo.Details.Count; index++)
            {
                var row = memo.Details[index];
                if (ids.Contains(row.LinkedId))
                {
                    row.Delete();
                }
            }
        }

        private void FillClaimIds(VotingRecord person, PersonLinkTable memo)
        {
            foreach (PersonLinkTable.PersonLinkRow foreign in memo.Links)
            {
                person.ClaimIds.Add(foreign.LinkedId);
            }
        }

        private void FillVoteIndices(VotingRecord person, DetailDataSet memo)
        {
            foreach (DetailDataSet.DetailRow foreign in memo.Details)
            {
                person.VoteIndices.Add(foreign.LinkedId);
            }
        }

        public int CountMembers()
        {
            return this.recordRepository.CountLinks(this.procedureId);
        }

        /// <summary>
        /// Returns false when some other key in the map has exactly the same VoteIndices, compared
        /// as sorted lists including repeats; it returns true otherwise. Example: person 3 with [7,
        /// 2] against key 5 with [2, 7] gives false, while the same list under key 3 is ignored.
        /// </summary>
        public bool HasSameLinks(VotingRecord person)
        {
            var requisites = person.VoteIndices.OrderBy(v => v).ToList();
            var persons = this.recordRepository.GetLinkMap(this.procedureId, null);
            foreach (var k in persons.Keys)
            {
                var sortedLinks = persons[k].OrderBy(o => o).ToList();
                if (requisites.Count.Equals(sortedLinks.Count))
                {
                    var isRef = true;
                    for (var x = 0; x < requisites.Count; x++)
                    {
                        if (requisites[x] != sortedLinks[x])
                        {
                            isRef = false;
                            break;
                        }
                    }

                    if (isRef && person.Ordinal != k)
                    {
                        return false;
                    }
                }
            }

            return true;
        }

        public void MoveToFamily(Guid personSourceId, IDbTransaction transaction)
        {
            // Runs inside the caller's transaction, so committing or rolling back is the caller's
            // job.
            this.recordRepository.CopyLinks(this.procedureId, personSourceId, transaction);
        }

    }
}
