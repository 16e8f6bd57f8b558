using System.Collections.Generic;
using gartaro.valvinia.rbnk;
using Xunit;

/// <summary>The bank directory client (rbnk) as its callers use it, through its interface; a local HTTP server stands for the service.</summary>
public class RbnkClientTests
{
    [Fact]
    public void Branch_search_through_the_interface_sends_the_query_as_query_and_the_inn_as_inn()
    {
        var asked = new List<string>();
        var listener = DatamartAnswersTests.Serve(new Dictionary<string, string> { ["/api-gartaro.php"] = "{\"ok\":true,\"results\":[]}" }, asked, out var url);
        try
        {
            IClient client = new Client(url.Replace("/api.php", ""));
            client.Найти_филиалы_банка_по_строке_поиска(inn: "7707083893", query_text: "Tver", limit: 10);
        }
        finally { listener.Stop(); }

        Assert.Equal(new[] { "api-gartaro.php?action=select.filials&query=Tver&options[inn]=7707083893&options[limit]=10" }, asked);
    }
}
