/*
 * Plain data carrier for one submission message. ISubmitionMessageProvider fills it for a managed
 * procedure, and the ISubmitionMessageService methods read it to render text. It holds no logic
 * and no checks, so each value is exactly what the provider set.
 */
using System;
using OBVEVO.Domain.ManagerProcedure;

namespace GARTARO.Documents.Domain
{
  public class SubmitionMessageInfo
  {

    /// <summary>
    /// Nullable, so the procedure may have no close date yet.
    /// </summary>
    public DateTime? CloseDate { get; set; }

    public string CorrespondenceAddres { get; set; }

    public DateTime CourtDate { get; set; }

    public string CourtAddres { get; set; }

    public string CourtName { get; set; }

    public DateTime ProcedureStart { get; set; }

    /// <summary>
    /// Nullable counterpart to ProcedureStart; it may be absent while ProcedureStart always holds a
    /// value.
    /// </summary>
    public DateTime? ProcedureStartResolute { get; set; }

    public DateTime ManagerAssign { get; set; }

    /// <summary>
    /// Nullable counterpart to ManagerAssign; it may be absent while ManagerAssign always holds a
    /// value.
    /// </summary>
    public DateTime? ManagerAssignResolute { get; set; }

    public string CaseNumber { get; set; }



    public string DebtorName { get; set; }

    /// <summary>
    /// An id, not text; the declined forms of the name are kept elsewhere under it.
    /// </summary>
    public Guid DebtorDeclensionId { get; set; }

    public Sex DebtorSex { get; set; }

    public string PreviousFiosFormulation { get; set; }

    public string DebtorOGRN { get; set; }

    public string DebtorINN { get; set; }

    public string DebtorSNILS { get; set; }

    public string PlaceBirth { get; set; }

    /// <summary>
    /// Non-nullable, so an unknown birth date shows up as DateTime.MinValue rather than null.
    /// </summary>
    public DateTime DateBirth { get; set; }

    public string RegisterAddres { get; set; }

    public string FacticalAddres { get; set; }

    public bool IsDeregisteredDueDeath { get; set; }

    public string ManagerName { get; set; }

    public bool IsActing { get; set; }

    public string ManagerINN { get; set; }

    public string ManagerSNILS { get; set; }

    public string MembershipName { get; set; }

    public string MembershipINN { get; set; }

    public string MembershipOGRN { get; set; }

    public string MembershipAddress { get; set; }

    /// <summary>
    /// Uses the DocumentOnInproductionProcedure type from the OBVEVO.Domain.ManagerProcedure
    /// namespace.
    /// </summary>
    public DocumentOnInproductionProcedure BeginFoundationType { get; set; }

    public DocumentOnInproductionProcedure AssignFoundtaionType { get; set; }

    public string BeginFoundationCourt { get; set; }

    public string AssignFoundationCourt { get; set; }

    /// <summary>
    /// Set on its own rather than computed from ProcedureStart and ManagerAssign, so it can
    /// disagree with them if the provider sets it that way.
    /// </summary>
    public bool IsProcedureStartEqualsManagerAssign { get; set; }
  }
}
