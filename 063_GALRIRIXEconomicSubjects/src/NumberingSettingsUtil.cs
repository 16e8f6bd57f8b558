/*
 * Copies and compares numbering state. Each settings object holds a Template plus three counters:
 * LastNumber, YearLastNumber and LastGenerationTime. The full settings hold one such object for
 * incoming numbering and one for outgoing numbering, and each is copied separately.
 */
using System.Xml.Serialization;
using GALRIRIX.Economic.Subjects.NumberingProcessor;

namespace GALRIRIX.Economic.Subjects
{
    public class NumberingSettingsUtil
    {
        public static void CopyFromTo(IFullNumberingSettings from, IFullNumberingSettings to)
        {
            CopyFromTo(from.IncomingNumberingSettings, to.IncomingNumberingSettings);
            CopyFromTo(from.OutcomingNumberingSettings, to.OutcomingNumberingSettings);
        }

        public static void CopyFromTo(INumbers from, INumbers to)
        {
            to.LastNumber = from.LastNumber;
            to.YearLastNumber = from.YearLastNumber;
            to.LastGenerationTime = from.LastGenerationTime;
        }

        public static void CopyFromTo(INumberingSettings from, INumberingSettings to)
        {
            to.Template = from.Template;
            // The counters are reached through as-casts, so both settings objects must also
            // implement INumbers.
            CopyFromTo(from as INumbers, to as INumbers);
        }

        public static bool AreEqual(INumbers ns1, INumbers ns2)
        {
            return
                ns1.LastNumber == ns2.LastNumber
                && ns1.YearLastNumber == ns2.YearLastNumber
                && ns1.LastGenerationTime == ns2.LastGenerationTime ;
        }


        public static bool AreEqual(INumberingSettings ns1, INumberingSettings ns2)
        {
            // Equal only when the Template and all three counters match.
            return
                ns1.Template == ns2.Template
                && AreEqual(ns1 as INumbers, ns2 as INumbers);
        }

    }
}
