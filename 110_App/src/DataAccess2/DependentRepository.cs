/*
 * Wraps a SummaryRepository tied to one procedure GUID and turns its typed data-set rows into
 * Customer and Shipment objects, and Shipments back into rows. Customers are read once in the
 * constructor into a dictionary keyed by CustomerId. If that first read throws, the cache is left
 * null and GetDependents or FindDependent retry it on their next call. Shipment reads go to the
 * SummaryRepository on every call. Writes build a one-row DependentTable stamped with this
 * repository's procedure id.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using App.Messages;

namespace DataAccess2
{
    public class DependentRepository
    {
        private readonly Guid procedureId;
        private readonly SummaryRepository summaryRepository;

        /// <summary>
        /// Customer cache keyed by CustomerId; null means it is not loaded yet or the constructor's
        /// load failed, and either case makes the next read reload it.
        /// </summary>
        private Dictionary<int, Customer> dependents;

        public DependentRepository(IDbConnection conn, Guid procedureInfo)
        {
            
            this.summaryRepository = new SummaryRepository(conn);
            this.procedureId = procedureInfo;

            // Any exception during the first load is swallowed so construction still succeeds; a
            // failure during a later lazy reload reaches the caller instead.
            try
            {
                this.LoadDependents();
            }
            catch (Exception)
            {
                this.dependents = null;
            }
        }

        private void LoadDependents()
        {
            // LoadAll takes no procedure id, so the cache holds every person row it returns, not
            // only those of this procedure.
            var personData = this.summaryRepository.LoadAll();
            this.dependents = new Dictionary<int, Customer>();
            foreach (PersonDataSet.PersonRow supportType in personData.Persons)
            {
                var customer = this.ToCustomer(supportType);
                // Dictionary.Add throws if two rows share a CustomerId.
                this.dependents.Add(customer.CustomerId, customer);
            }
        }

        public Money2 LoadSummary()
        {
            return this.summaryRepository.LoadSummary(this.procedureId);
        }

        public IList<Customer> GetDependents()
        {
            if (this.dependents == null)
            {
                this.LoadDependents();
            }

            // Returns a new list on each call, so callers can change it without touching the
            // cache.
            return this.dependents.Values.ToList();
        }

        public Customer FindDependent(int costId)
        {
            if (this.dependents == null)
            {
                this.LoadDependents();
            }

            // An unknown id gives null rather than an exception.
            if (this.dependents.ContainsKey(costId))
            {
                return this.dependents[costId];
            }

            return null;
        }

        public IList<Shipment> GetRelations()
        {
            var costs = this.summaryRepository.LoadByGuid(this.procedureId);
            var result = new List<Shipment>();
            foreach (DependentTable.DependentRow costInfo in costs.Dependents)
            {
                var cost = this.ToShipment(costInfo);
                result.Add(cost);
            }

            return result;
        }

        public Shipment FindRelation(int costInfoId)
        {
            var costInfo = this.summaryRepository.LoadById(costInfoId);
            // Only the first returned row is used; an empty result gives null.
            if (costInfo.Dependents.Count > 0)
            {
                return this.ToShipment(costInfo.Dependents[0]);
            }

            return null;
        }

        public void AddRelation(Shipment costInfo)
        {

            var costEntity = this.ToDataSet(costInfo);
            this.summaryRepository.InsertRows(costEntity);
        }

        public void RemoveRelation(Shipment costInfo)
        {
            // Builds the same one-row table as AddRelation but passes it to UpdateRows.
            var cost = this.ToDataSet(costInfo);
            this.summaryRepository.UpdateRows(cost);
        }

        public void RemoveRelationById(int costInfoId)
        {
            this.summaryRepository.DeleteById(costInfoId);
        }

        public int SaveRelation(int costTypeId)
        {
            // Writes nothing; returns the CountMatching result for the given type id within this
            // procedure.
            return this.summaryRepository.CountMatching(costTypeId, this.procedureId);
        }

        private Customer ToCustomer(PersonDataSet.PersonRow costInfoTable)
        {
            var costType = new Customer();
            costType.CustomerId = costInfoTable.CustomerId;
            costType.Name = costInfoTable.Name;
            costType.Email = costInfoTable.Email;
            costType.Phone = costInfoTable.Phone;
            return costType;
        }

        /// <summary>
        /// Nullable columns are checked with the Is...Null helpers first, because the typed getters
        /// throw on DBNull; a null column leaves the Shipment property at its default.
        /// </summary>
        private Shipment ToShipment(DependentTable.DependentRow costInfo)
        {
            var cost = new Shipment();
            cost.ParcelCount = costInfo.ParcelCount;
            cost.BoxCount = costInfo.BoxCount;
            if (!costInfo.IsShippedAtNull())
            {
                cost.ShippedAt = costInfo.ShippedAt;
            }

            if (!costInfo.IsDeliveredAtNull())
            {
                cost.DeliveredAt = costInfo.DeliveredAt;
            }

            if (!costInfo.IsCostNull())
            {
                cost.Cost = costInfo.Cost;
            }

            cost.Carrier = costInfo.Carrier;
            cost.Rank = costInfo.Rank;
            return cost;
        }

        /// <summary>
        /// A null Shipment value leaves its column unassigned, so the new row keeps that column's
        /// default. ProcedureId always comes from this repository, never from the Shipment.
        /// </summary>
        private DependentTable ToDataSet(Shipment costInfo)
        {
            var cost = new DependentTable();
            var costRow = cost.Dependents.NewDependentsRow();
            costRow.ParcelCount = costInfo.ParcelCount;
            costRow.BoxCount = costInfo.BoxCount;
            if (costInfo.ShippedAt.HasValue)
            {
                costRow.ShippedAt = costInfo.ShippedAt.Value;
            }

            if (costInfo.DeliveredAt.HasValue)
            {
                costRow.DeliveredAt = costInfo.DeliveredAt.Value;
            }

            if (costInfo.Cost.HasValue)
            {
                costRow.Cost = costInfo.Cost.Value;
            }

            costRow.Carrier = costInfo.Carrier;
            costRow.Rank = costInfo.Rank;
            costRow.ProcedureId = this.procedureId;
            cost.Dependents.AddDependentsRow(costRow);
            return cost;
        }

        

        public IList<Shipment> GetRelationsOf(int costInfoId)
        {
            // Unlike GetRelations, rows are looked up by an int code here, not by the procedure
            // GUID.
            var costs = this.summaryRepository.LoadByCode(costInfoId);
            var result = new List<Shipment>();

            foreach (DependentTable.DependentRow costTable in costs.Dependents.Rows)
            {
                var cost = this.ToShipment(costTable);
                result.Add(cost);
            }

            return result;
        }
    }
}
