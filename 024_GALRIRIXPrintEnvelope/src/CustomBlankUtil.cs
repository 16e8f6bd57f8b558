/*
 * Formats a blank's size as its width and then its height followed by the millimetre unit, for
 * example "110 x 220 мм".
 */
using System.Xml.Serialization;

using GALRIRIX.PrintEnvelope.CustomBlank;


namespace GALRIRIX.PrintEnvelope
{
    public class CustomBlankUtil
    {
        public static string BuildSizeText(ICustomBlank blank)
        {
            return string.Format("{0} x {1} мм", blank.Width, blank.Height);           
        }
    }
}
