/*
 * One tab row, made of procedure, manager, creditor and claim parts plus two message parts.
 */
namespace GARTARO.MonitoringProcedures.CreditorClaim.Models
{
    public class TabItemInfo
    {
        /// <summary>
        /// Every part starts as an empty object, so a row decoded from JSON that lacks a part still
        /// has it, and readers such as OpenRevocationMark can use item.Claim directly.
        /// </summary>
        public ManagerProcedureInfo ManagerProcedure { get; set; } = new ManagerProcedureInfo();
        public Fio Manager { get; set; } = new Fio();
        public ContactInfo Creditor { get; set; } = new ContactInfo();
        public CreditorClaimInfo Claim { get; set; } = new CreditorClaimInfo();
        public EfrsbDemandInfo ReceivingCreditorDemand { get; set; } = new EfrsbDemandInfo();
        public EfrsbDemandInfo CreditorsDemandRegistered { get; set; } = new EfrsbDemandInfo();
    }
}
