/*
 * Serializable option set for summary settings; its copy constructor and CopyFrom both defer
 * entirely to the OptionSet copy.
 */
using System;
using System.Xml.Serialization;

namespace App.Forms3
{
    [Serializable]
    public class SummaryOptions : App.Import2.OptionSet
    {
        public SummaryOptions()
        {
        }

        public SummaryOptions(SummaryOptions aa)
        {
            this.CopyFrom(aa);
        }

        public void CopyFrom(SummaryOptions aa)
        {
            base.CopyFrom(aa);
        }
    }
}
