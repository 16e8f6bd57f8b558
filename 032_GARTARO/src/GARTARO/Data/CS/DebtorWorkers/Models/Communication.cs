/*
 * Plain container for a contact's area code, phone, cell phone, email and fax strings, with no
 * validation.
 */
namespace GARTARO.Data.CS.DebtorWorkers.Models
{
    public class Communication
    {
        public string AreaCode { get; set; }
        public string Phone { get; set; }
        public string CellPhone { get; set; }
        public string Email { get; set; }
        public string Fax { get; set; }
    }
}
