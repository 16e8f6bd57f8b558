/*
 * Plain data holder for an arbitral decree message. It carries the decision type and court,
 * optional dates and a loss amount, and free-text fields, and nullable members let a value stay
 * unset instead of taking a default.
 */
namespace Interop.Elrolor.Controller.MessageActions.Messages.ArbitralDecree
{
    using System;

    public class ArbitralDecreeMessageModel
    {
        public CourtDecisionType CourtDecisionType { get; set; }

        public string Court { get; set; }

        public DateTime? DecisionDate { get; set; }

        public ArbitrManagerType ArbitrManagerType { get; set; }

        public DateTime? ProcedureProlongationDate { get; set; }

        public string ArbitrManagerIllegalActionType { get; set; }

        public string TerminationType { get; set; }

        public decimal? LossesFromArbitrManagerActionsAmount { get; set; }

        public DateTime? NextCourtSessionDate { get; set; }

        /// <summary>
        /// Three states: true, false, or null when not given.
        /// </summary>
        public bool? DecisionMadeDueToCancellationRestructuringPlan { get; set; }

        public string DischargeFromObligations { get; set; }
    }
}
