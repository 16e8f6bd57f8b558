/*
 * Describes one report column by four strings, Code, Label, Description and Unit, each null until
 * set and stored exactly as given.
 */
using System.Xml.Serialization;
using System.Xml.Schema;
using System.ComponentModel;
namespace App.Forms2
{
    public class ReportColumns
    {

        /// <summary>
        /// Nothing here requires Code to be unique or non-empty; two instances with the same Code
        /// remain independent objects.
        /// </summary>
        private string code;
        public string Code
        {
            get
            {
                return this.code;
            }
            set
            {
                this.code = value;
            }
        }

        private string label;
        public string Label
        {
            get
            {
                return this.label;
            }
            set
            {
                this.label = value;
            }
        }

        private string description;
        public string Description
        {
            get
            {
                return this.description;
            }
            set
            {
                this.description = value;
            }
        }

        /// <summary>
        /// Unit is kept as free text, and no conversion or check ties it to any value.
        /// </summary>
        private string unit;
        public string Unit
        {
            get
            {
                return this.unit;
            }
            set
            {
                this.unit = value;
            }
        }
    }
}
