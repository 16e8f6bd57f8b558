/*
 * Holds one measure record as three independent strings, Key, Value and Reference, each null until
 * set, with no checks or links between them.
 */
using System.Xml.Serialization;
using System.Xml.Schema;
namespace App.Forms2
{
    public class MeasureEntry
    {

        private string key;
        public string Key
        {
            get
            {
                return this.key;
            }
            set
            {
                this.key = value;
            }
        }

        private string value;
        public string Value
        {
            get
            {
                return this.value;
            }
            set
            {
                // Here this.value is the field and the bare value is the setter's implicit
                // parameter; without this. the line would assign the parameter to itself and leave
                // the field unchanged.
                this.value = value;
            }
        }

        private string reference;
        public string Reference
        {
            get
            {
                return this.reference;
            }
            set
            {
                this.reference = value;
            }
        }
    }
}
