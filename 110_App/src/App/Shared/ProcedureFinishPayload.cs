/*
 * Aggregates a header, a creditor record, contact and claim details, lists of creditors,
 * registrations, totals, summaries, assets and valuations, and a ManagerProcedureFinishModel into
 * a single object.
 */
using OBVEVO.Domain.ManagerProcedure;
using System.Collections.Generic;

namespace App.Shared
{
    public class ProcedureFinishPayload
    {
        public H Header { get; set; }

        public CreditorRecord Procedure { get; set; }

        public CreditorContact Contact { get; set; }

        public ClaimDetails Details { get; set; }

        public List<CreditorDetails> Creditors { get; set; }

        public List<ClaimRegistration> Registrations { get; set; }

        public List<ClaimTotals> Totals { get; set; }

        public List<ClaimSummary> Summaries { get; set; }

        public List<AssetEntry> Assets { get; set; }

        public List<AssetValuation> Valuations { get; set; }

        public ManagerProcedureFinishModel FinishModel { get; set; }
    }
}
