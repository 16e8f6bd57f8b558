using System.Linq;
using System.Windows.Forms;
using GARTARO.WebView2Adapter;
using Xunit;

public class RuntimeNotFoundTests
{
    [Fact]
    public void Browser_container_without_the_WebView2_runtime_shows_the_install_notice_instead()
    {
        using (var form = new Form())
        {
            var container = new UCWebView2Container { Dock = DockStyle.Fill };
            form.Controls.Add(container);
            container.Navigate("file:///index.html");
            Application.DoEvents();

            Assert.False(container.IsRuntimeAvailable);
            Assert.IsType<UCWebView2RuntimeNotFound>(container.Controls.Cast<Control>().Single());
        }
    }
}
