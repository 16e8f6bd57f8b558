using System.Collections.Generic;
using System.Globalization;
using System.Threading;
using Declension.Helpers;
using Newtonsoft.Json;
using Xunit;

/// <summary>
/// The receiving-claim sums as the program passes them to the EFRSB form: written to the "Claims"
/// JSON and read back from it, in the program's Russian culture.
/// </summary>
public class JsonConvertersTests
{
    [Fact]
    public void ReceivingClaimSumReadsBackAsWritten()
    {
        var culture = Thread.CurrentThread.CurrentCulture;
        Thread.CurrentThread.CurrentCulture = new CultureInfo("ru-RU");
        try
        {
            string json = JsonConvert.SerializeObject(new List<DebtInfo> { new DebtInfo { DebtSum = 1234567.5m } });

            Assert.Equal(1234567.5m, JsonConvert.DeserializeObject<List<DebtInfo>>(json)[0].DebtSum);
        }
        finally { Thread.CurrentThread.CurrentCulture = culture; }
    }
}
