/*
 * Describes one failed item, with identifiers for sender, receiver, debtor and case. When
 * deserialized without it, id_request stays at 0. TimeCreated is kept as a string.
 */
using log4net;

namespace valvinia.evrono.Models
{
    public class ErrorManifest
    {
        public string type { get; set; }
        public string Batch { get; set; }
        public string BatchType { get; set; }
        public string Id { get; set; }
        public string SenderINN { get; set; }
        public string ReceiverINN { get; set; }
        public string DebtorINN { get; set; }
        public string BankruptId { get; set; }
        public string EFRSB { get; set; }
        public string CaseNumber { get; set; }
        public int id_request { get; set; }
        public string guid_ticket { get; set; }
        public string Error { get; set; }
        public string TimeCreated { get; set; }
    }

}
