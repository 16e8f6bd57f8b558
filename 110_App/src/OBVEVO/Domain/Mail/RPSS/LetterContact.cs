/*
 * Describes one party of a letter: an IsPerson flag, separate name parts, an INN, a full name and
 * an address, all stored unvalidated.
 */
namespace OBVEVO.Domain.Mail.RPSS
{
    public class LetterContact
    {
        public bool IsPerson { get; set; }
        public string LastName { get; set; }
        public string FirstName { get; set; }
        public string MiddleName { get; set; }
        public string INN { get; set; }
        public string FullName { get; set; }
        public string Address { get; set; }
    }
}
