/*
 * Simple control-person model whose FullName is computed on every read from the three name parts.
 * EqualByFullname compares two people by that computed name.
 */
using System;

namespace Interop.Mimelio.Subsidiary.Model
{
    public class MimelioControlPerson
    {
        public string Lastname { get; set; }
        public string Firstname { get; set; }
        public string Middlename { get; set; }
        public string FullName 
        { 
            get 
            { 
                return this.GetAllName(); 
            } 
        }
        public string Inn { get; set; }
        public string Ogrn { get; set; }
        public string WorkPosition { get; set; }
        public DateTime StartControlDate { get; set; }
        public bool IsPhysical { get; set; }

        /// <summary>
        /// Strings start empty, so GetAllName never sees null. StartControlDate stays
        /// DateTime.MinValue and IsPhysical stays false until they are set.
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
        /// A space is added after each part whenever the builder already holds text, and then the
        /// ends are trimmed. For example, "" + "Ivan" + "" gives "Ivan". "Ivanov" + "" +
        /// "Petrovich" gives "Ivanov  Petrovich", with two inner spaces.
        /// </summary>
        private string GetAllName()
        {
            System.Text.StringBuilder builder = new System.Text.StringBuilder();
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

        /// <summary>
        /// This is an exact, case-sensitive string comparison of the computed names. Neither
        /// argument may be null.
        /// </summary>
        public static bool EqualByFullname(MimelioControlPerson personA, MimelioControlPerson personB)
        {
            return personA.FullName == personB.FullName;
        }
    }
}
