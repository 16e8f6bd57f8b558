/*
 * Plain property bag of procedure, debtor, verdict and manager contact text plus one boolean; with
 * no JSON attributes, its keys follow the serializer's naming settings.
 */
namespace OBVEVO.Domain.MassReport.CreditorSent
{
    public class CreditorMessageModel
    {
        public string ProcedureShortName { get; set; }

        public string FullDebtorName { get; set; }

        public string VerdictNumber { get; set; }

        public string FullManagerName { get; set; }

        public string ManagerPhoneNumber { get; set; }

        public string ManagerEmail { get; set; }

        public bool IsDebtorWomen { get; set; } // Пол должника
    }
}
