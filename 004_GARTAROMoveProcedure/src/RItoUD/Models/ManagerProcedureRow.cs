/*
 * Public flat holder for one manager procedure record, made only of auto-properties with no
 * MapToField tags and no behaviour. ManagerId, ProcedureId, DeptorId and ManprocId are
 * non-nullable Guids. The dates are nullable DateTime, so a missing date reads as null rather than
 * a default date.
 */
using GARTARO.DBHelpers;
using System;

namespace GARTARO.MoveProcedure.RItoUD.Models
{
    public class ManagerProcedureRow
    {
        public Guid ManagerId { get; set; }

        public Guid ProcedureId { get; set; }

        public Guid DeptorId { get; set; }

        public DateTime? DeclarationDate { get; set; }

        public string Description { get; set; }

        public string Notes { get; set; }

        /// <summary>
        /// VerdictDefId and VerdictId are strings, not Guids.
        /// </summary>
        public string VerdictDefId { get; set; }

        public string VerdictId { get; set; }

        public DateTime? ProcedureStart { get; set; }

        public DateTime? ProcStartResolute { get; set; }

        public DateTime? AssignedManagerDate { get; set; }

        public DateTime? AssignedManagerResolute { get; set; }

        /// <summary>
        /// BeginFoundation, AppointFoundation and DeceasedFoundation are non-nullable short values,
        /// so an unset one reads as 0.
        /// </summary>
        public short BeginFoundation { get; set; }

        /// <summary>
        /// BeginFoundationCourt, AppointFoundationCourt, DeceasedFoundationCourt and
        /// InfoAboutDeposit start as string.Empty. Every other string property starts as null, so
        /// code reading this row must allow both.
        /// </summary>
        public string BeginFoundationCourt { get; set; } = string.Empty;

        public short AppointFoundation { get; set; }

        public string AppointFoundationCourt { get; set; } = string.Empty;

        public DateTime? ProcedureFinish { get; set; }

        public short DeceasedFoundation { get; set; }

        public DateTime? DeceasedResolutionDate { get; set; }

        public DateTime? DeceasedFoundationDate { get; set; }

        public DateTime? ProcedureContinue { get; set; }

        public DateTime? RegistryCloseDate { get; set; }

        public Guid? OwnerContactId { get; set; }

        public string OwnerInfo { get; set; }

        public Guid? ContactId { get; set; }

        public Guid? RosreestrId { get; set; }

        public string JudgeName { get; set; }

        public Guid? DeclarantId { get; set; }

        public string DeclarantName { get; set; }

        public string NewspaperNo { get; set; }

        public string PosterNo { get; set; }

        public DateTime? PublicationDate { get; set; }

        public Guid? NewspaperContactId { get; set; }

        public string EnsurenceDopName { get; set; }

        public string EnsurenceDopNumber { get; set; }

        /// <summary>
        /// ManagerFee is a non-nullable decimal, so an absent fee reads as 0, while ManagerFeeDate
        /// may be null.
        /// </summary>
        public decimal ManagerFee { get; set; }

        public DateTime? ManagerFeeDate { get; set; }

        public string MaskMailIn { get; set; }

        public string MaskMailOut { get; set; }

        public DateTime? FedresursDate { get; set; }

        public string FedresursNumber { get; set; }

        public string InventoryData { get; set; }

        public string EstimateData { get; set; }

        public string Appeals { get; set; }

        public string Measure { get; set; }

        /// <summary>
        /// ProjectGroupId is the only nullable int here.
        /// </summary>
        public int? ProjectGroupId { get; set; }

        public DateTime? NextSessionDate { get; set; }

        public DateTime? AssemblyDate { get; set; }

        public Guid ManprocId { get; set; }

        public string InfoAboutDeposit { get; set; } = string.Empty;

        public bool IsDepositActionsFinished { get; set; }

        public string DeceasedFoundationCourt { get; set; } = string.Empty;

        /// <summary>
        /// ProcedureContinueHistoryJson, DealJson and EfrsbMessageSettingsJson hold JSON as raw
        /// strings; nothing in this class parses them.
        /// </summary>
        public string ProcedureContinueHistoryJson { get; set; }

        public string ManagerEmail { get; set; }

        public DateTime? AccountsReportAuPeriodStart { get; set; }

        public DateTime? AccountsReportAuPeriodEnd { get; set; }

        public string DealJson { get; set; }

        public string EfrsbMessageSettingsJson { get; set; }
    }
}
