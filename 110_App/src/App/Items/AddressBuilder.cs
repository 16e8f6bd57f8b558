/*
 * Product whose title falls back to one assembled from four address lines when no title has been
 * set.
 */
using System.Text;
using App.Calendar.Refresh;
using App.Resources;

namespace App.Items
{
    public class AddressBuilder : Product
    {
        string line1 = StringTable.ao();
        string line2 = StringTable.ao();
        string line3 = StringTable.ao();
        string line4 = StringTable.ao();
    
        public string Line1
        {
            get { return line1; }
            set { line1 = value; }
        }

        public string Line2
        {
            get { return line2; }
            set { line2 = value; }
        }

        public string Line3
        {
            get { return line3; }
            set { line3 = value; }
        }

        public string Line4
        {
            get { return line4; }
            set { line4 = value; }
        }

        public override string Title
        {
            // A title equal to the value StringTable.ao() returns counts as unset, so assigning
            // that value brings the built title back.
            get { return base.Title == StringTable.ao() ? BuildTitle() : base.Title; }
            set
            {
                base.Title = value;
            }
        }

        /// <summary>
        /// Lines are taken in the order Line4, Line1, Line3, Line2. Each is skipped when it equals
        /// the unset value and each has its own format string. Once the builder holds text, a later
        /// line gets StringTable.LocalText487() as its first format argument. For example, with
        /// only Line4 and Line2 set, Line2 is appended after Line4 with that value, while Line2
        /// alone gets StringTable.ao() instead.
        /// </summary>
        private string BuildTitle()
        {
            StringBuilder q = new StringBuilder();
 
                if (Line4 != StringTable.ao())
                {
                    q.AppendFormat(StringTable.CachedString784(), this.Line4);
                }
                if (Line1 != StringTable.ao())
                {
                    q.AppendFormat(StringTable.eaF(), q.Length > 0 ? StringTable.LocalText487() : StringTable.ao(), this.Line1);
                }
                if (Line3 != StringTable.ao())
                {
                    q.AppendFormat(StringTable.eaf(), q.Length > 0 ? StringTable.LocalText487() : StringTable.ao(), this.Line3);
                }
                if (Line2 != StringTable.ao())
                {
                    q.AppendFormat(StringTable.eaG(), q.Length > 0 ? StringTable.LocalText487() : StringTable.ao(), this.Line2);
                }

            return q.ToString();
        }
    }
}
