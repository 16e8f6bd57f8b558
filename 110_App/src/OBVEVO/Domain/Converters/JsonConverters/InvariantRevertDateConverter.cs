/*
 * Reuses DateConverter's logic with year-first, slash-separated formats and the invariant culture.
 */
using Newtonsoft.Json;
using System.Globalization;

namespace OBVEVO.Domain.Converters.JsonConverters
{
    public class InvariantRevertDateConverter : DateConverter
    {
        public InvariantRevertDateConverter()
        {
            // форматы для десериализации
            _incomingFormats = new[] { "yyyy/MM/dd", "yyyy/MM/dd H:mm", "yy/MM/dd", "yy/MM/dd H:mm" };
            // The output includes the time; for example, 5 March 2021 14:07 is written as
            // "2021/03/05 14:07".
            _outcomingFormat = "yyyy/MM/dd H:mm";
            _formatProvider = CultureInfo.InvariantCulture;
        }
    }
}
