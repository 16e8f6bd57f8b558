/*
 * A control person or company as read by ControlPersonParser; for companies the name is held in
 * Lastname. FullName joins the name parts, and EqualByFullname compares entries by it, which the
 * parser combines with Inn to drop duplicates.
 */
using System;
using System.Text;

namespace Interop.Mimelio.Subsidiary.Model
{
    public class MimelioControlPerson
    {
        public string Lastname { get; set; }

        public string Firstname { get; set; }

        public string Middlename { get; set; }

        /// <summary>
        /// Appends a space after each part once the builder holds text, then trims the ends.
        /// Lastname empty, Firstname "B" and Middlename empty gives "B ", trimmed to "B". Inner
        /// double spaces stay, so "A", empty and "C" gives "A  C".
        /// </summary>
        public string FullName
        {
            get
            {
                StringBuilder builder = new StringBuilder();
                builder.Append(this.Lastname);
                if (builder.Length > 0)
                {
                    builder.Append(" ");
                }

                builder.Append(this.Firstname);
                if (builder.Length > 0)
                {
                    builder.Append(" ");
                }

                builder.Append(this.Middlename);

                return builder.ToString().Trim();
            }
        }

        public string Inn { get; set; }

        public string Ogrn { get; set; }

        public string WorkPosition { get; set; }

        public DateTime StartControlDate { get; set; }

        public bool IsPhysical { get; set; }

        /// <summary>
        /// Strings start empty rather than null. StartControlDate stays at DateTime.MinValue, which
        /// the parser's IsValid treats as no date, and IsPhysical starts false.
        /// </summary>
        public MimelioControlPerson()
        {
            this.Lastname = string.Empty;
            this.Firstname = string.Empty;
            this.Middlename = string.Empty;
            this.Inn = string.Empty;
            this.Ogrn = string.Empty;
            this.WorkPosition = string.Empty;
        }

        /// <summary>
        /// Exact, case-sensitive comparison of the two FullName values.
        /// </summary>
        public static bool EqualByFullname(MimelioControlPerson personA, MimelioControlPerson personB)
        {
            return (personA.FullName == personB.FullName);
        }
    }
}
