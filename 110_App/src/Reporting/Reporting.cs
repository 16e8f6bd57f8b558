/*
 * Holds per-record permission flags (Assignment) and generic progress figures (Progress) used by
 * report objects. Assignment resolves either its record id or its plan, scope and owner ids
 * through ProcedureService, then ApplyPermissions sets its flags from caller input and from
 * whether the owner has a default debtor. Progress keeps totals and derives rounded percentages
 * whenever Update or Recalculate runs.
 */
namespace Reporting
{
    using System;
    using System.Runtime.InteropServices;

    [System.Runtime.InteropServices.ComVisible(true)]
    public class Assignment
    {
        public System.Guid RecordId;

        public System.Guid PlanId;

        public System.Guid ScopeId;

        public System.Guid OwnerId;

        public bool IsEnabled;

        private bool canEdit;

        private bool canView;

        private bool canPrint;

        private bool dataAccess;

        /// <summary>
        /// Loads the procedure by record id, inside the given transaction when one is passed, and
        /// copies plan, scope and owner ids from the first returned row; all four permission flags
        /// start true and IsEnabled false.
        /// </summary>
        public Assignment(System.Guid recordId, System.Data.IDbTransaction transaction = null)
        {
            this.RecordId = System.Guid.Empty;
            this.PlanId = System.Guid.Empty;
            this.ScopeId = System.Guid.Empty;
            this.OwnerId = System.Guid.Empty;
            this.IsEnabled = false;
            this.canEdit = true;
            this.canView = true;
            this.canPrint = true;
            this.dataAccess = true;
            this.RecordId = recordId;
            global::CreditorRegistry.ManagerProcedureDataSet.ManagerProcedureRow procedure = global::DataSync.ProcedureService.LoadByIdentifierInTransaction(this.RecordId, transaction).A[0];
            this.PlanId = procedure.A;
            this.ScopeId = procedure.a;
            this.OwnerId = procedure.B;
        }

        public Assignment(System.Guid planId, System.Guid scopeId, System.Guid ownerId)
        {
            this.RecordId = System.Guid.Empty;
            this.PlanId = System.Guid.Empty;
            this.ScopeId = System.Guid.Empty;
            this.OwnerId = System.Guid.Empty;
            this.IsEnabled = false;
            this.canEdit = true;
            this.canView = true;
            this.canPrint = true;
            this.dataAccess = true;
            this.PlanId = planId;
            this.ScopeId = scopeId;
            this.OwnerId = ownerId;
            // The booking is looked up only when all three ids are non-empty; otherwise RecordId
            // stays Guid.Empty.
            if ((((this.PlanId != System.Guid.Empty) && (this.ScopeId != System.Guid.Empty)) && (this.OwnerId != System.Guid.Empty)))
            {
                this.RecordId = global::DataSync.ProcedureService.LoadBooking(this.PlanId, this.ScopeId, this.OwnerId).A[0].IdentifierValue4;
            }

        }

        [System.Runtime.CompilerServices.SpecialName()]
        public bool CanEdit()
        {
            return this.canEdit;
        }

        [System.Runtime.CompilerServices.SpecialName()]
        public bool CanView()
        {
            return this.canView;
        }

        [System.Runtime.CompilerServices.SpecialName()]
        public bool CanPrint()
        {
            return this.canPrint;
        }

        [System.Runtime.CompilerServices.SpecialName()]
        public bool DataAccess()
        {
            return this.dataAccess;
        }

        /// <summary>
        /// Edit and view are copied as given; print and data access depend on whether OwnerId has a
        /// default debtor, checked outside any transaction. With a default debtor print takes
        /// secondary and data access takes primary; without one print takes primary and data access
        /// is false, so (true, true, true, false) with no default debtor yields print true and data
        /// access false.
        /// </summary>
        public void ApplyPermissions(bool edit, bool view, bool primary, bool secondary)
        {
            bool hasDefaultDebtor = global::DataAccess.DebtorRepository.HasDefaultDebtor(this.OwnerId, ((System.Data.IDbTransaction)(null)));
            this.canEdit = edit;
            this.canView = view;
            if (hasDefaultDebtor)
            {
                this.canPrint = secondary;
                this.dataAccess = primary;
            }
            else
            {
                this.canPrint = primary;
                this.dataAccess = false;
            }

        }
    }

    [System.Runtime.InteropServices.ComVisible(true)]
    public class Progress
    {
        public double Completed;

        public double Total;

        public double Percent;

        public double Remaining;

        public double RemainingPercent;

        public int Mode;

        public Progress()
        {
            this.Completed = 0;
            this.Total = 0;
            this.Percent = 0;
            this.Remaining = 0;
            this.RemainingPercent = 0;
            this.Mode = 0;
        }

        /// <summary>
        /// Remaining is derived only here; Recalculate reads it as stored, so assigning Completed
        /// directly leaves it unchanged.
        /// </summary>
        public void Update(double total, double completed)
        {
            this.Total = total;
            this.Completed = completed;
            this.Remaining = total - completed;
            this.Recalculate();
        }

        public void Recalculate()
        {
            // Mode 1 forces Percent to 100 and leaves RemainingPercent untouched; any other Mode
            // uses the ratios below.
            if ((this.Mode == 1))
            {
                this.Percent = 100;
            }
            else
            {
                if ((this.Total > 0))
                {
                    // Values are rounded to two decimals with Math.Round's default to-even
                    // midpoint rule; total 8 and completed 3 give Percent 37.5 and
                    // RemainingPercent 62.5.
                    this.Percent = System.Math.Round((this.Completed / (this.Total + double.Epsilon)) * 100, 2);
                    this.RemainingPercent = System.Math.Round((this.Remaining / (this.Total + double.Epsilon)) * 100, 2);
                }
                else
                {
                    // A zero or negative total reports nothing done and everything remaining.
                    this.Percent = 0;
                    this.RemainingPercent = 100;
                }

            }

        }
    }
}
