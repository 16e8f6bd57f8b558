/*
 * Holds one section as a position number, a heading and a list of PlanItem objects, with no logic
 * tying them together.
 */
using System.Xml.Serialization;
using System.Xml.Schema;
namespace App.Forms2
{
    public class PlanSection
    {

        /// <summary>
        /// Position starts at 0 and accepts any int, negative or repeated; nothing here sorts
        /// sections by it.
        /// </summary>
        private int position;
        public int Position
        {
            get
            {
                return this.position;
            }
            set
            {
                this.position = value;
            }
        }

        private string heading;
        public string Heading
        {
            get
            {
                return this.heading;
            }
            set
            {
                this.heading = value;
            }
        }

        /// <summary>
        /// Items starts as null, not as an empty list, so calling Add on it before a list is
        /// assigned throws NullReferenceException.
        /// </summary>
        private System.Collections.Generic.List<PlanItem> items;
        public System.Collections.Generic.List<PlanItem> Items
        {
            get
            {
                return this.items;
            }
            set
            {
                this.items = value;
            }
        }
    }
}
