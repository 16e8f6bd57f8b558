/*
 * A flat set of string fields for sender, receiver, debtor, form type and procedure. SenderDate is
 * a string, not a DateTime, so its format is left to whoever fills or reads it. Every field may be
 * null, and nothing here enforces a combination.
 */
namespace valvinia.evrono.Models
{
    public class EVRONO_Item
    {
        public string SenderType { get; set; }
        public string SenderINN { get; set; }
        public string SenderName { get; set; }
        public string SenderLastName { get; set; }
        public string SenderFirstName { get; set; }
        public string SenderMiddleName { get; set; }
        public string SenderDate { get; set; }
        public string ReceiverType { get; set; }
        public string ReceiverINN { get; set; }
        public string ReceiverName { get; set; }
        public string ReceiverLastName { get; set; }
        public string ReceiverFirstName { get; set; }
        public string ReceiverMiddleName { get; set; }
        public string ReceiverReplyId { get; set; }
        public string DebtorType { get; set; }
        public string DebtorINN { get; set; }
        public string DebtorName { get; set; }
        public string DebtorLastName { get; set; }
        public string DebtorFirstName { get; set; }
        public string DebtorMiddleName { get; set; }
        public string FormType { get; set; }
        public string Procedure { get; set; }
        public string FRSB { get; set; }
    }
}
