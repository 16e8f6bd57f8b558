/*
 * Configures the inherited fields for year-first dates: four accepted input patterns, with a four-
 * or two-digit year and optional hours and minutes, plus one output pattern, all under the
 * invariant culture.
 */
using System.Globalization;

namespace OBVEVO.Domain.Converters.JsonConverters
{
    public class InvariantRevertDateConverter : DateConverter
    {
        public InvariantRevertDateConverter()
        {
            _incomingFormats = new string[4]
            {
                "yyyy/MM/dd",
                "yyyy/MM/dd H:mm",
                "yy/MM/dd",
                "yy/MM/dd H:mm"
            };
            _outcomingFormat = "yyyy/MM/dd H:mm";
            _formatProvider = CultureInfo.InvariantCulture;
        }
    }
}
