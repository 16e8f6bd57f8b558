/*
 * Holds, as plain settable properties with no logic of their own, the data about a debtor, its
 * manager and membership organization, court hearing, procedure dates and foundations, plus a
 * close date and correspondence address.
 */
using System;

using OBVEVO.Domain.Debtor;
using OBVEVO.Domain.ManagerProcedure;

namespace GARTARO.MonitoringProcedures.KommersantMessages.Models
{
    public class SubmitionMessageInfo
    {
        /// <summary>
        /// Nullable, so an unset close date stays null, unlike the non-nullable dates below, which
        /// read as DateTime.MinValue when never assigned.
        /// </summary>
        public DateTime? CloseDate { get; set; }
        public string CorrespondenceAddres { get; set; }   

        #region...CourtHearings...

        public DateTime CourtDate { get; set; }
        public string CourtAddres { get; set; }
        public string CourtName { get; set; }

        #endregion

        #region...ProcedureData...

        public DateTime ProcedureStart { get; set; }
        public DateTime? ProcedureStartResolute { get; set; }

        public DateTime ManagerAssign { get; set; }
        public DateTime? ManagerAssignResolute { get; set; }

        public string CaseNumber { get; set; }

        #endregion

        #region...Debtor...

        public string DebtorName { get; set; }
        /// <summary>
        /// A Guid defaults to Guid.Empty when not set, and nothing in this class checks that it was
        /// filled.
        /// </summary>
        public Guid DebtorDeclensionId { get; set; }
        public Sex DebtorSex { get; set; }
        public string PreviousFiosFormulation { get; set; }
        public string DebtorOGRN { get; set; }
        public string DebtorINN { get; set; }
        public string DebtorSNILS { get; set; }
        public string PlaceBirth { get; set; }
        public DateTime DateBirth { get; set; }
        public string RegisterAddres { get; set; }
        public string FacticalAddres { get; set; }
        public bool IsDeregisteredDueDeath { get; set; }

        #endregion

        #region...Manager...

        public string ManagerName { get; set; }
        public bool IsActing { get; set; }
        public string ManagerINN { get; set; }
        public string ManagerSNILS { get; set; }

        public string MembershipName { get; set; }
        public string MembershipINN { get; set; }
        public string MembershipOGRN { get; set; }
        public string MembershipAddress { get; set; }

        public DocumentOnInproductionProcedure BeginFoundationType { get; set; }
        public DocumentOnInproductionProcedure AssignFoundtaionType { get; set; }
        public string BeginFoundationCourt { get; set; }
        public string AssignFoundationCourt { get; set; }

        #endregion

        /// <summary>
        /// Only a stored flag: it is not computed from ProcedureStart and ManagerAssign, so whoever
        /// fills the object must keep it consistent with those two dates.
        /// </summary>
        public bool IsProcedureStartEqualsManagerAssign { get; set; }
    }
}
