/*
 * Reads and writes the violations of one procedure and the catalogue of violation types. The types
 * are cached in a dictionary keyed by type id. The constructor tries to fill the cache and
 * swallows any failure; the type accessors then retry the load while the cache is null, so a load
 * error surfaces on first use instead of at construction. Violations are mapped between
 * ViolationDS rows and Violation models in both directions, with nullable columns handled
 * separately.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;

using GARTARO.Subsidiary.Data.DAO;
using GARTARO.Subsidiary.Data.Datasets;
using GARTARO.Subsidiary.Data.Models;

namespace GARTARO.Subsidiary.Data.BO {

    public class ViolationBO {
        private readonly Guid _manprocId;
        private readonly ViolationDAO _dao;
        /// <summary>
        /// Null means the types are not loaded; the field is filled by
        /// FillViolationTypesDictionary.
        /// </summary>
        private Dictionary<int, ViolationType> _violationTypes;

        public ViolationBO(IDbConnection conn, Guid manprocId) {
            _dao = new ViolationDAO(conn);
            _manprocId = manprocId;
            // A failure here leaves the cache null, so the object can still be used for
            // violations.
            try {
                FillViolationTypesDictionary();
            }
            catch { // если не удалось получить виды НАРУШЕНИЙ
                _violationTypes = null;
            }
        }

        private void FillViolationTypesDictionary() {
            var dsViolationTypes = _dao.GetAllViolationTypes();
            _violationTypes = new Dictionary<int, ViolationType>();
            foreach (ViolationTypeDS.ViolationTypeRow row in dsViolationTypes.ViolationType) {
                ViolationType violationType = GetViolationTypeFromRow(row);
                // Add throws if two type rows share an id.
                _violationTypes.Add(violationType.ViolationTypeId, violationType);
            }
        }

        public TotalInfo GetViolationTotals() {
            return _dao.GetViolationTotals(_manprocId);
        }

        public IList<ViolationType> GetAllViolationTypes() {
            // Retries a load that may have failed in the constructor; an exception raised now
            // propagates to the caller.
            if (_violationTypes == null) {
                FillViolationTypesDictionary();
            }

            return _violationTypes.Values.ToList();
        }

        public ViolationType GetViolationTypeById(int violationTypeId) {
            if (_violationTypes == null) {
                FillViolationTypesDictionary();
            }

            // An unknown id gives null rather than throwing.
            if (_violationTypes.ContainsKey(violationTypeId)) {
                return _violationTypes[violationTypeId];
            }

            return null;
        }

        /// <summary>
        /// Returns an empty list when the procedure has no violations.
        /// </summary>
        public IList<Violation> GetAllViolations() {
            var dataSet = _dao.GetAllViolations(_manprocId);

            List<Violation> result = new List<Violation>();
            foreach (ViolationDS.ViolationRow row in dataSet.Violation) {
                var violation = GetViolationFromRow(row);
                result.Add(violation);
            }

            return result;
        }

        public Violation GetViolationById(int violationId) {
            // The lookup uses the violation id alone and is not scoped to this procedure.
            var dataSet = _dao.GetViolationById(violationId);
            if (dataSet.Violation.Count > 0) {
                return GetViolationFromRow(dataSet.Violation[0]);
            }

            return null;
        }

        public void AddViolation(Violation violation) {
            var dataSet = GetViolationDSFromViolation(violation);
            _dao.AddViolation(dataSet);
        }

        public void UpdateViolation(Violation violation) {
            var dataSet = GetViolationDSFromViolation(violation);
            _dao.UpdateViolation(dataSet);
        }

        public void DeleteViolation(int violationId) {
            _dao.DeleteViolation(violationId);
        }

        public int GetLastNumberByTypeId(int violationTypeId) {
            // Scoped by both the type and this procedure.
            return _dao.GetLastNumberByTypeAndManprocId(violationTypeId, _manprocId);
        }

        private ViolationType GetViolationTypeFromRow(ViolationTypeDS.ViolationTypeRow row) {
            return new ViolationType() {
                ViolationTypeId = row.violation_type_id,
                Name = row.type_name,
                Number = row.type_num,
                LawText = row.law_article
            };
        }

        private Violation GetViolationFromRow(ViolationDS.ViolationRow row) {
            Violation violation = new Violation();

            violation.Id = row.violation_id;
            violation.TypeId = row.violation_type_id;
            // Typed dataset accessors throw on DBNull, so optional columns are checked first and
            // left null in the model.
            if (!row.Isstart_dateNull()) {
                violation.StartDate = row.start_date;
            }
            if (!row.Isfinish_dateNull()) {
                violation.FinishDate = row.finish_date;
            }
            if (!row.Isdamage_sumNull()) {
                violation.DamageSum = row.damage_sum;
            }
            violation.Description = row.description;
            violation.NumberLine = row.number_line;
            return violation;
        }

        private ViolationDS GetViolationDSFromViolation(Violation violation) {
            var ds = new ViolationDS();
            var row = ds.Violation.NewViolationRow();

            // Null model values are left unset, and the row is always stamped with this object's
            // procedure id, not one carried by the model.
            row.violation_id = violation.Id;
            row.violation_type_id = violation.TypeId;
            if (violation.StartDate.HasValue) {
                row.start_date = violation.StartDate.Value;
            }
            if (violation.FinishDate.HasValue) {
                row.finish_date = violation.FinishDate.Value;
            }
            if (violation.DamageSum.HasValue) {
                row.damage_sum = violation.DamageSum.Value;
            }
            row.description = violation.Description;
            row.number_line = violation.NumberLine;
            row.manproc_id = _manprocId;

            ds.Violation.AddViolationRow(row);

            return ds;
        }

        public IList<Violation> GetViolationByProsecutionId(int prosecutionId) {
            var ds = _dao.GetViolationsByProsecutionId(prosecutionId);
            List<Violation> result = new List<Violation>();
            // Each row is cast to the typed ViolationRow so it can share the same mapping as the
            // other reads.
            foreach (ViolationDS.ViolationRow row in ds.Violation.Rows) {
                var violation = GetViolationFromRow(row);
                result.Add(violation);
            }

            return result;
        }
    }
}
