/*
 * Loads, assembles and saves the prosecution records of one procedure, together with their links
 * to control persons and violations. ProsecutionDAO returns a prosecution as one row per linked
 * control person, and FillProsecutionsDictionary folds those rows into a single object per
 * prosecution id. The "full" variants then resolve the linked ids into objects through
 * ControlPersonBO and ViolationBO, on the same connection. Writes turn the model back into typed
 * datasets: AddProsecution builds fresh link rows, while UpdateProsecution diffs the wanted ids
 * against the stored link rows. A separate JSON text holding SubsidiaryInfo records is read and
 * replaced as a whole by the OldProsecution methods.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;

using Newtonsoft.Json;

using GARTARO.Subsidiary.Data.DAO;
using GARTARO.Subsidiary.Data.Datasets;
using OBVEVO.Domain.Procedures;

namespace GARTARO.Subsidiary.Data.BO {
    /// <summary>
    /// Lists, totals and the copy are scoped to the procedure Guid fixed at construction; the get,
    /// update and delete calls by prosecution id pass only that id to the DAO.
    /// </summary>
    public class ProsecutionBO {

        private readonly ProsecutionDAO _dao;
        private readonly Guid _manprocId;

        public ProsecutionBO(IDbConnection conn, Guid manprocId) {
            _dao = new ProsecutionDAO(conn);
            _manprocId = manprocId;
        }

        public TotalInfo GetProsecutionTotals() {
            return _dao.GetProsecutionTotals(_manprocId);
        }

        public TotalInfo GetOldProsecutionTotals() {
            // The stored text is a JSON array of SubsidiaryInfo; null or empty text yields zero
            // totals.
            string subsidiarinesDB = _dao.GetAllOldProsecution(_manprocId);

            TotalInfo totalInfo = new TotalInfo() {
                Sum = 0,
                Count = 0
            };

            if (!string.IsNullOrEmpty(subsidiarinesDB)) {
                var subsidiarines = JsonConvert.DeserializeObject<List<SubsidiaryInfo>>(subsidiarinesDB);
                // Count includes entries without a claim sum, while Sum adds only those that have
                // one: entries with sums 100, none and 50 give Sum 150 and Count 3.
                foreach (var subsidiarine in subsidiarines) {
                    if (subsidiarine.СуммаТребований.HasValue) {
                        totalInfo.Sum += subsidiarine.СуммаТребований.Value;
                    }
                    totalInfo.Count++;
                }
            }

            return totalInfo;
        }

        public IList<Prosecution> GetAllProsecutions() {
            Dictionary<int, Prosecution> prosecutionsDict = new Dictionary<int, Prosecution>();
            // Returns one Prosecution per prosecution id with its control person and violation ids
            // filled, but with no resolved objects.
            FillProsecutionsDictionary(_manprocId, prosecutionsDict);

            return prosecutionsDict.Values.ToList();
        }

        public IList<ProsecutionFull> GetAllProsecutionsFull() {
            Dictionary<int, ProsecutionFull> prosecutionsDict = new Dictionary<int, ProsecutionFull>();
            FillProsecutionsDictionary(_manprocId, prosecutionsDict);

            // заполнить связанных субъектов обжалования
            ControlPersonBO cpBO = new ControlPersonBO(_dao.Connection, _manprocId);
            // ToDictionary throws if two control persons share an id; the lookup resolves each
            // linked id without scanning the list.
            var controlPersonsDictionary = cpBO.GetAll().ToDictionary(c => c.ControlPersonId, c => c);

            // заполнить связанные нарушения
            ViolationBO violationBO = new ViolationBO(_dao.Connection, _manprocId);
            var violationDictionary = violationBO.GetAllViolations().ToDictionary(v => v.Id, v => v);

            // Ids with no matching object in this procedure are collected and removed after the
            // loop, because removing from a list inside its own foreach throws. This keeps each id
            // list matched to its object list. Example: ControlPersonIds [1, 4] with only person 1
            // known leaves ControlPersonIds [1] and one object.
            foreach (var prosecution in prosecutionsDict.Values) {
                List<int> emptyControlPersonIds = new List<int>();
                foreach (var cpId in prosecution.ControlPersonIds) {
                    if (controlPersonsDictionary.ContainsKey(cpId)) {
                        prosecution.ControlPersons.Add(controlPersonsDictionary[cpId]);
                    }
                    else {
                        emptyControlPersonIds.Add(cpId);
                    }
                }
                foreach (var empCpId in emptyControlPersonIds) {
                    prosecution.ControlPersonIds.Remove(empCpId);
                }

                // The same list is reused to collect the unresolved violation ids.
                emptyControlPersonIds.Clear();
                foreach (var vId in prosecution.ViolationIds) {
                    if (violationDictionary.ContainsKey(vId)) {
                        prosecution.Violations.Add(violationDictionary[vId]);
                    }
                    else {
                        emptyControlPersonIds.Add(vId);
                    }
                }
                foreach (var empVId in emptyControlPersonIds) {
                    prosecution.ViolationIds.Remove(empVId);
                }
            }

            return prosecutionsDict.Values.ToList();
        }

        /// <summary>
        /// Generic so that one folding routine fills either Prosecution or ProsecutionFull; the
        /// caller supplies the dictionary, which ends up keyed by prosecution id.
        /// </summary>
        private void FillProsecutionsDictionary<TProsecution>(Guid manprocId, Dictionary<int, TProsecution> prosecutionsDict) where TProsecution : Prosecution, new() {
            // заполнение главной части проверяемых
            var dataSet = _dao.GetAllProsecutions(manprocId);
            // The dataset has one row per linked control person, so an id seen again only adds its
            // control person id. Example: rows (5, person 1) and (5, person 2) give one
            // prosecution 5 with ControlPersonIds [1, 2]; the scalar fields come from the first
            // row.
            foreach (ProsecutionDS.ProsecutionRow row in dataSet.Prosecution) {
                TProsecution prosecution = new TProsecution();
                if (prosecutionsDict.ContainsKey(row.prosecution_id)) {
                    prosecution = prosecutionsDict[row.prosecution_id];
                }
                else {
                    prosecution = GetProsecutionFromRow<TProsecution>(row);
                    prosecutionsDict.Add(prosecution.ProsecutionId, prosecution);
                }
                prosecution.ControlPersonIds.Add(row._control_person_id);
            }

            // заполнение ID связанных нарушений
            var violationDs = _dao.GetAllProsecutionViolations(manprocId);
            // Violation links are attached only to prosecutions already built from the first
            // dataset; links for any other prosecution id are skipped.
            foreach (ProsecutionViolationDS.ProsecutionViolationRow row in violationDs.ProsecutionViolation) {
                if (prosecutionsDict.ContainsKey(row.prosecution_id)) {
                    int id = row.prosecution_id;
                    prosecutionsDict[id].ViolationIds.Add(row.violation_id);
                }
            }
        }

        /// <summary>
        /// Returns an empty list, never null, when no JSON is stored.
        /// </summary>
        public IList<SubsidiaryInfo> GetAllOldProsecutions() {
            string subsidiarinesDB = _dao.GetAllOldProsecution(_manprocId);
            if (!string.IsNullOrEmpty(subsidiarinesDB)) {
                return JsonConvert.DeserializeObject<List<SubsidiaryInfo>>(subsidiarinesDB);
            }
            else {
                return new List<SubsidiaryInfo>();
            }
        }

        /// <summary>
        /// Replaces the whole stored JSON with the serialized list, so entries not in the list are
        /// not kept.
        /// </summary>
        public void UpdateOldProsecutions(IList<SubsidiaryInfo> oldProsecutions) {
            string subsidiarinesDB = JsonConvert.SerializeObject(oldProsecutions);
            _dao.SetOldProsecution(_manprocId, subsidiarinesDB);
        }

        public Prosecution GetByControlPerson(ControlPerson person) {
            // Builds an unsaved template in memory; no database lookup is made.
            return GetProsecutionFromControlPerson(person);
        }

        public void AddProsecution(Prosecution prosecution) {
            // The new id is the DAO's last number plus one and overrides any ProsecutionId on the
            // argument. The same id is written into the prosecution row and every link row, so all
            // three datasets refer to one record. Example: a last number of 41 gives id 42 to the
            // row and all its links.
            int lastNumber = _dao.GetLastNumber() + 1;
            ProsecutionDS dsProsecution = GetProsecutionDSFromProsecution(prosecution);
            dsProsecution.Prosecution[0].prosecution_id = lastNumber;

            ProsecutionViolationDS dsProsecutionViolation = GetProsecutionViolationDS(lastNumber, prosecution.ViolationIds);
            ProsecutionControlPersonDS dsProsecutionControlPerson = GetProsecutionControlPersonDS(lastNumber, prosecution.ControlPersonIds);

            // All three datasets are handed to the DAO in a single call.
            _dao.AddProsecution(dsProsecution, dsProsecutionViolation, dsProsecutionControlPerson);
        }

        public void UpdateProsecution(Prosecution prosecution) {
            int prosecutionId = prosecution.ProsecutionId;
            // The prosecution row is rebuilt from the model, but the link rows are loaded from the
            // database and edited in place, so only the links that changed become new or deleted
            // rows.
            ProsecutionDS dsProsecution = GetProsecutionDSFromProsecution(prosecution);

            // получить текущие нарушения проверяемого
            var dsCurrentProsecutionViolation = _dao.GetProsecutionViolationsByProsecutionId(prosecutionId);
            var currentViolations = dsCurrentProsecutionViolation.ProsecutionViolation.Select(pr => pr.violation_id).ToArray();

            // получить текущие КЛ проверяемого
            var dsCurrentProsecutionControlPersons = _dao.GetProsecutionControlPersonsByProsecutionId(prosecutionId);
            var currentControlPersons = dsCurrentProsecutionControlPersons.ProsecutionControlPerson.Select(c => c.control_person_id).ToArray();


            // добавление новых записей в ТВЯИ проверяемого
            var addingViolations = prosecution.ViolationIds.Where(vid => !currentViolations.Contains(vid));
            AddViolationsToDS(dsCurrentProsecutionViolation, prosecution.ProsecutionId, addingViolations);

            // удаление записей ТВЯИ проверяемого
            var deletingViolations = currentViolations.Where(vid => !prosecution.ViolationIds.Contains(vid));
            // Additions run first; the added ids are not in currentViolations, so the delete pass
            // never matches the new rows.
            DeleteViolationsInDS(dsCurrentProsecutionViolation, deletingViolations);

            // добавление записей в ТВКЛ проверяемого
            var addingControlPersons = prosecution.ControlPersonIds.Where(cid => !currentControlPersons.Contains(cid));
            AddControlPersonsToDS(dsCurrentProsecutionControlPersons, prosecutionId, addingControlPersons);

            // удаление записей в ТВКЛ проверяемого
            var deletingControlPersons = currentControlPersons.Where(cid => !prosecution.ControlPersonIds.Contains(cid));
            DeleteControlPersonsInDS(dsCurrentProsecutionControlPersons, deletingControlPersons);

            // The edited link datasets hold both the newly added rows and the rows marked deleted.
            _dao.UpdateProsecution(dsProsecution, dsCurrentProsecutionViolation, dsCurrentProsecutionControlPersons);
        }

        public void DeleteProsecution(int prosecutionId) {
            _dao.DeleteProsecution(prosecutionId);
        }

        public Prosecution GetById(int prosecutionId) {
            // Returns null when no row has this id.
            ProsecutionDS dsRow = _dao.GetById(prosecutionId);
            if (dsRow.Prosecution.Count > 0) {
                Prosecution prosecution = GetProsecutionFromRow<Prosecution>(dsRow.Prosecution[0]);

                // заполнить нарушения
                var dsViolations = _dao.GetProsecutionViolationsByProsecutionId(prosecutionId);
                var dsCP = _dao.GetProsecutionControlPersonsByProsecutionId(prosecutionId);

                // Only the ids are filled here; GetFullById also loads the linked objects.
                FillProsecutionViolations(prosecution, dsViolations);
                FillProsecutionControlPersons(prosecution, dsCP);

                return prosecution;
            }

            return null;
        }

        public ProsecutionFull GetFullById(int prosecutionId) {
            // Unlike GetAllProsecutionsFull, the ids here are taken from the loaded objects
            // themselves, so the id lists mirror the object lists.
            ProsecutionDS dsRow = _dao.GetById(prosecutionId);
            if (dsRow.Prosecution.Count > 0) {
                ProsecutionFull prosecution = GetProsecutionFromRow<ProsecutionFull>(dsRow.Prosecution[0]);

                ViolationBO violationBO = new ViolationBO(_dao.Connection, _manprocId);
                var violations = violationBO.GetViolationByProsecutionId(prosecutionId);
                foreach (var v in violations) {
                    prosecution.Violations.Add(v);
                    prosecution.ViolationIds.Add(v.Id);
                }

                ControlPersonBO cpBO = new ControlPersonBO(_dao.Connection, _manprocId);
                var cps = cpBO.GetControlPersonsByProsecution(prosecutionId);
                foreach (var cp in cps) {
                    prosecution.ControlPersons.Add(cp);
                    prosecution.ControlPersonIds.Add(cp.ControlPersonId);
                }

                return prosecution;
            }

            return null;
        }

        /// <summary>
        /// Nullable columns are tested with their Is...Null methods first, because a typed dataset
        /// accessor throws on DBNull; model properties for null columns keep their defaults.
        /// </summary>
        private TProsecution GetProsecutionFromRow<TProsecution>(ProsecutionDS.ProsecutionRow row) where TProsecution : Prosecution, new() {
            TProsecution prosecution = new TProsecution();

            prosecution.ProsecutionId = row.prosecution_id;
            if (!row.Isclaim_sumNull()) {
                prosecution.ClaimSum = row.claim_sum;
            }
            prosecution.ProsecutionResult = row.prosecution_result;
            if (!row.Issend_dateNull()) {
                prosecution.SendDate = row.send_date;
            }
            if (!row.Isjud_act_dateNull()) {
                prosecution.JudActDate = row.jud_act_date;
            }

            return prosecution;
        }

        private Prosecution GetProsecutionFromControlPerson(ControlPerson controlPerson) {
            // The id -1 marks a prosecution that is not yet stored; the template carries only the
            // given control person.
            Prosecution result = new Prosecution() {
                ProsecutionId = -1,
                ControlPersonIds = new List<int>() { controlPerson.ControlPersonId },
                ClaimSum = null,
                ProsecutionResult = String.Empty,
                SendDate = null,
                JudActDate = null
            };

            return result;
        }

        private ProsecutionDS GetProsecutionDSFromProsecution(Prosecution prosecution) {
            var ds = new ProsecutionDS();
            var row = ds.Prosecution.NewProsecutionRow();
            // For AddProsecution this id is replaced afterwards; for UpdateProsecution it
            // identifies the row to update.
            row.prosecution_id = prosecution.ProsecutionId;
            // Null model values are left unset, so the column keeps its default.
            if (prosecution.ClaimSum.HasValue) {
                row.claim_sum = prosecution.ClaimSum.Value;
            }
            row.prosecution_result = prosecution.ProsecutionResult;
            if (prosecution.SendDate.HasValue) {
                row.send_date = prosecution.SendDate.Value;
            }
            if (prosecution.JudActDate.HasValue) {
                row.jud_act_date = prosecution.JudActDate.Value;
            }

            ds.Prosecution.AddProsecutionRow(row);

            return ds;
        }

        /// <summary>
        /// Writes one link row per id, so duplicate ids give duplicate rows.
        /// </summary>
        private ProsecutionViolationDS GetProsecutionViolationDS(int prosecutionId, IEnumerable<int> violationIds) {
            var ds = new ProsecutionViolationDS();

            foreach (int vId in violationIds) {
                var pv = ds.ProsecutionViolation.NewProsecutionViolationRow();
                pv.prosecution_id = prosecutionId;
                pv.violation_id = vId;
                ds.ProsecutionViolation.AddProsecutionViolationRow(pv);
            }

            return ds;
        }

        private ProsecutionControlPersonDS GetProsecutionControlPersonDS(int prosecutionId, IEnumerable<int> controlPersonIds) {
            var ds = new ProsecutionControlPersonDS();

            foreach (int vId in controlPersonIds) {
                var pv = ds.ProsecutionControlPerson.NewProsecutionControlPersonRow();
                pv.prosecution_id = prosecutionId;
                pv.control_person_id = vId;
                ds.ProsecutionControlPerson.AddProsecutionControlPersonRow(pv);
            }

            return ds;
        }

        /// <summary>
        /// The lazy query passed in from UpdateProsecution is evaluated here, as the ids are
        /// enumerated.
        /// </summary>
        private void AddViolationsToDS(ProsecutionViolationDS ds, int prosecutionId, IEnumerable<int> addingViolations) {
            foreach (int vId in addingViolations) {
                var pv = ds.ProsecutionViolation.NewProsecutionViolationRow();
                pv.prosecution_id = prosecutionId;
                pv.violation_id = vId;
                ds.ProsecutionViolation.AddProsecutionViolationRow(pv);
            }
        }

        private void DeleteViolationsInDS(ProsecutionViolationDS ds, IEnumerable<int> deletingViolations) {
            // For rows loaded from the database, Delete only marks them as deleted and leaves them
            // in the table, so indexing up to Count stays aligned. The deleting sequence is
            // re-enumerated for each row.
            for (int i = 0; i < ds.ProsecutionViolation.Count; i++) {
                var row = ds.ProsecutionViolation[i];
                if (deletingViolations.Contains(row.violation_id)) {
                    row.Delete();
                }
            }
        }

        private void AddControlPersonsToDS(ProsecutionControlPersonDS ds, int prosecutionId, IEnumerable<int> addingControlPersons) {
            foreach (int cpId in addingControlPersons) {
                var pc = ds.ProsecutionControlPerson.NewProsecutionControlPersonRow();
                pc.prosecution_id = prosecutionId;
                pc.control_person_id = cpId;
                ds.ProsecutionControlPerson.AddProsecutionControlPersonRow(pc);
            }
        }

        /// <summary>
        /// Uses the same marking approach as DeleteViolationsInDS, here for control person links.
        /// </summary>
        private void DeleteControlPersonsInDS(ProsecutionControlPersonDS ds, IEnumerable<int> deletingControlPersons) {
            for (int i = 0; i < ds.ProsecutionControlPerson.Count; i++) {
                var row = ds.ProsecutionControlPerson[i];
                if (deletingControlPersons.Contains(row.control_person_id)) {
                    row.Delete();
                }
            }
        }

        /// <summary>
        /// Appends to the existing list, so calling it twice duplicates the ids.
        /// </summary>
        private void FillProsecutionViolations(Prosecution prosecution, ProsecutionViolationDS ds) {
            foreach (ProsecutionViolationDS.ProsecutionViolationRow row in ds.ProsecutionViolation) {
                prosecution.ViolationIds.Add(row.violation_id);
            }
        }

        private void FillProsecutionControlPersons(Prosecution prosecution, ProsecutionControlPersonDS ds) {
            foreach (ProsecutionControlPersonDS.ProsecutionControlPersonRow row in ds.ProsecutionControlPerson) {
                prosecution.ControlPersonIds.Add(row.control_person_id);
            }
        }

        public int GetProsecutionsCount() {
            return _dao.GetProsecutionsCount(_manprocId);
        }

        /// <summary>
        /// Returns false when another stored prosecution of this procedure has exactly the same set
        /// of control persons. Both sides are sorted first, so order does not matter: [3, 1] equals
        /// a stored [1, 3]. A match on the prosecution's own id is ignored, so an edited
        /// prosecution does not conflict with itself.
        /// </summary>
        public bool IsUniqueProsecutionControlPersons(Prosecution prosecution) {
            var ids = prosecution.ControlPersonIds.OrderBy(x => x).ToList();

            var prosecutionsData = _dao.GetProsecutionControlPersonsByManprocId(_manprocId, null);
            foreach (var procId in prosecutionsData.Keys) {
                var currentProsecutionData = prosecutionsData[procId].OrderBy(x => x).ToList();
                // Lists of different length cannot be equal, so only same-length lists are
                // compared element by element.
                if (ids.Count.Equals(currentProsecutionData.Count)) {
                    var flag = true;
                    for (int i = 0; i < ids.Count; i++) {
                        if (ids[i] != currentProsecutionData[i]) {
                            flag = false;
                            break;
                        }
                    }
                    if (flag && prosecution.ProsecutionId != procId) {
                        return false;
                    }
                }
            }

            return true;
        }

        public void CopyToNewProcedure(Guid newManprocId, IDbTransaction tr) {
            // The caller owns the transaction and decides whether the copy is committed.
            _dao.CopyProsecutionsToNewProcedure(_manprocId, newManprocId, tr);
        }
    }
}
