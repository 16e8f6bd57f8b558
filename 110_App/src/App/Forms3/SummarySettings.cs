/*
 * XML-serializable settings document for summary reports that maps its column groups and options
 * onto Document2 storage under their serialized names. Exported builds, on first use, one static
 * list holding a single ProfileFormatter; FormattedText and AccessChecker both read that shared
 * list. Load deserializes into this type through Document2.Load.
 */
using System;
using System.Xml.Serialization;
using App.Import2;
using App.Processing;

namespace App.Forms3
{
    [Serializable]
    [XmlRoot(Namespace = "Settings")]
    [XmlInclude(typeof(SummaryOptions))]
    [XmlInclude(typeof(SummaryColumnFormat))]
    public class SummarySettings : Document2
    {
        private static System.Collections.ArrayList defaultColumns;

        public static System.Collections.ArrayList Exported()
        {
            if (defaultColumns == null)
            {
                defaultColumns = new System.Collections.ArrayList();
                defaultColumns.Add(new ProfileFormatter());
            }

            return defaultColumns;
        }

        public SummarySettings()
        {
            // Options starts as an empty SummaryOptions, so the Preferences cast succeeds before
            // anything is loaded.
            this.Options = new SummaryOptions();
        }

        /// <summary>
        /// Serializes the base Groups list under ColumnFormats, with each element written as a
        /// SummaryColumnFormat.
        /// </summary>
        [XmlArrayItem(typeof(SummaryColumnFormat))]
        [XmlArray(ElementName = "ColumnFormats")]
        public System.Collections.ArrayList ColumnFormats
        {
            get 
            { 
                return this.Groups; 
            }
            set 
            { 
                this.Groups = value; 
            }
        }

        [XmlElement("options")]
        public SummaryOptions Preferences
        {
            get
            {
                return (SummaryOptions)this.Options;
            }
            set
            {
                this.Options = value;
            }
        }

        public override void Reset()
        {
            base.Reset();
        }

        /// <summary>
        /// Left out of the XML because it returns the shared static list rather than data belonging
        /// to this document.
        /// </summary>
        [XmlIgnore]
        public override System.Collections.ArrayList FormattedText
        {
            get
            {
                return SummarySettings.Exported();
            }
        }

        public override Rule GetRootGroup()
        {
            SummaryColumnFormat aa = new SummaryColumnFormat();
            return aa;
        }

        public static SummarySettings Load(string aa)
        {
            Document2 ab = Document2.Load(aa, typeof(SummarySettings));
            return ((SummarySettings)ab);
        }
    }
}
