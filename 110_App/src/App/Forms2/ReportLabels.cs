/*
 * Holds three independent text strings for a report, Caption, Note and Footnote, each null until
 * set and kept without trimming or checks.
 */
using System.Xml.Serialization;
using System.Xml.Schema;
namespace App.Forms2
{
    public class ReportLabels
    {

        private string caption;
        public string Caption
        {
            get
            {
                return this.caption;
            }
            set
            {
                this.caption = value;
            }
        }

        private string note;
        public string Note
        {
            get
            {
                return this.note;
            }
            set
            {
                this.note = value;
            }
        }

        /// <summary>
        /// Footnote is not tied to Note; setting either one leaves the other as it was.
        /// </summary>
        private string footnote;
        public string Footnote
        {
            get
            {
                return this.footnote;
            }
            set
            {
                this.footnote = value;
            }
        }
    }
}
