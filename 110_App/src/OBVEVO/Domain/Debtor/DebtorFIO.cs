/*
 * Holds a person's three name parts and uses their joined text for formatting, equality and
 * hashing.
 */
using System;
using System.Text;

namespace OBVEVO.Domain.Debtor
{
    /// <summary>
    /// Ф.И.О.
    /// </summary>
    public class DebtorFIO
    {
        public string Lastname { get; set; }          // Фамилия

        public string Middlename { get; set; }         // Отчество

        public string Firstname { get; set; }         // Имя

        public DebtorFIO()
        {
            Lastname = string.Empty;
            Middlename = string.Empty;
            Firstname = string.Empty;
        }

        /// <summary>
        /// Joins the parts as last, first, then middle name, skipping null or empty ones and
        /// putting a space before each part after the last name; L, F, M gives "L F M", while an
        /// empty last name with F gives " F".
        /// </summary>
        public override string ToString()
        {
            var sb = new StringBuilder();
            if (!String.IsNullOrEmpty(Lastname))
            {
                sb.Append(Lastname);
            }
            if (!String.IsNullOrEmpty(Firstname))
            {
                sb.AppendFormat(" {0}", Firstname);
            }
            if (!String.IsNullOrEmpty(Middlename))
            {
                sb.AppendFormat(" {0}", Middlename);
            }
            return sb.ToString();
        }

        /// <summary>
        /// Compares the joined text, so a last name of "L F" alone equals last name L plus first
        /// name F; GetHashCode hashes the same text to stay consistent.
        /// </summary>
        public override bool Equals(object obj)
        {
            if(obj == null || !(obj is DebtorFIO)) return false;
            return ((DebtorFIO)obj).ToString() == ToString();
        }
        public override int GetHashCode()
        {
            return ToString().GetHashCode();
        }
    }
}
