/*
 * Holds an array of RestructuringPlan.Measure items together with a title, subtitle and footer.
 * The three text fields are filled from App.Resources.StringTable.ao() as each instance is built,
 * before any constructor body runs, while Measures stays null until it is assigned.
 */
using System.Xml.Serialization;
using System.Xml.Schema;
namespace App.Forms2
{
    public class RestructuringSettings
    {

        private OBVEVO.Domain.ManagerReportPreview.RestructuringPlan.Measure[] measures;
        public OBVEVO.Domain.ManagerReportPreview.RestructuringPlan.Measure[] Measures
        {
            get
            {
                return this.measures;
            }
            set
            {
                this.measures = value;
            }
        }

        /// <summary>
        /// Each of the three field initialisers calls ao() on its own, so building one instance
        /// makes three calls; a setter given null replaces the default, and nothing here restores
        /// it.
        /// </summary>
        private string title = App.Resources.StringTable.ao();
        public string Title
        {
            get
            {
                return this.title;
            }
            set
            {
                this.title = value;
            }
        }

        private string subtitle = App.Resources.StringTable.ao();
        public string Subtitle
        {
            get
            {
                return this.subtitle;
            }
            set
            {
                this.subtitle = value;
            }
        }

        private string footer = App.Resources.StringTable.ao();
        public string Footer
        {
            get
            {
                return this.footer;
            }
            set
            {
                this.footer = value;
            }
        }
    }
}
