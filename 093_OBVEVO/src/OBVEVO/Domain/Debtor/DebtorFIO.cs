/*
 * Holds a debtor's last, first and middle names and treats two instances as equal when their
 * joined text matches. GetHashCode hashes that same text, so equal instances hash alike.
 */
using System.Text;

namespace OBVEVO.Domain.Debtor
{
    public class DebtorFIO
    {
        public string Lastname { get; set; }
        public string Middlename { get; set; }
        public string Firstname { get; set; }
        /// <summary>
        /// Starts all parts empty rather than null. ToString treats null and empty the same either
        /// way.
        /// </summary>
        public DebtorFIO()
        {
            this.Lastname = string.Empty;
            this.Middlename = string.Empty;
            this.Firstname = string.Empty;
        }
        /// <summary>
        /// Appends the non-empty parts in last, first, middle order, with a space before the second
        /// and third. With Lastname empty and Firstname "B" the result is " B", and the leading
        /// space is kept.
        /// </summary>
        public override string ToString()
        {
            StringBuilder sb = new StringBuilder();
            if (!string.IsNullOrEmpty(this.Lastname))
                sb.Append(this.Lastname);
            if (!string.IsNullOrEmpty(this.Firstname))
                sb.AppendFormat(" {0}", this.Firstname);
            if (!string.IsNullOrEmpty(this.Middlename))
                sb.AppendFormat(" {0}", this.Middlename);
            return sb.ToString();
        }
        public override bool Equals(object obj)
        {
            if (obj == null || !(obj is DebtorFIO))
                return false;
            // Because only the joined text is compared, the parts need not match one by one.
            // Lastname "A B" with an empty Firstname equals Lastname "A" with Firstname "B".
            return ((DebtorFIO)obj).ToString() == this.ToString();
        }
        /// <summary>
        /// Hashes the joined string, so it agrees with Equals.
        /// </summary>
        public override int GetHashCode()
        {
            return this.ToString().GetHashCode();
        }
    }
}
