/*
 * Plain holder of three settable strings, each null until assigned, with no validation.
 */
namespace OBVEVO.CaseBook.Procedures
{
    public class ProcedureExtendInfo
    {
        public string DebtorAddress { get; set; }
        public string CourtName { get; set; }
        public string JudgeName { get; set; }
    }
}
