/*
 * Plain holder for an earlier passport's serial, number, issuer, code and date, plus birth date
 * and place, all as text with no defaults.
 */
namespace OBVEVO.Domain.Debtor
{
    public class DebtorPreviousPassport
    {
        public string PassportSerial { get; set; }
        public string PassportNumber { get; set; }
        public string IssuedBy { get; set; }
        public string BirthDate { get; set; }
        public string BirthPlace { get; set; }
        public string PassportCode { get; set; }
        public string PassportDate { get; set; }
    }
}
