/*
 * Copies and compares numbering state: a template plus the last number, its year and the last
 * generation time. The full-settings overload copies the incoming and then the outgoing settings
 * through whichever overloads the properties' static types select.
 */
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
            // The as casts give static type INumbers, which selects the INumbers overload rather
            // than this one; if either object does not implement INumbers a null reaches it and
            // the first property access throws NullReferenceException.
            CopyFromTo(from as INumbers, to as INumbers);
        }

        public static bool AreEqual(INumbers ns1, INumbers ns2)
        {
            // All three values must match; Template is not compared here, only in the
            // INumberingSettings overload.
            return ns1.LastNumber == ns2.LastNumber
                && ns1.YearLastNumber == ns2.YearLastNumber
                && ns1.LastGenerationTime == ns2.LastGenerationTime;
        }

        public static bool AreEqual(INumberingSettings ns1, INumberingSettings ns2)
        {
            // Template is compared first, and the as casts select the INumbers overload, with the
            // same null rule as in CopyFromTo.
            return ns1.Template == ns2.Template && AreEqual(ns1 as INumbers, ns2 as INumbers);
        }
	}
}
