using System.IO;
using Xunit;

namespace valvinia.Tests
{
    /// <summary>The evrono module's pages (its web root, abrd/) ship beside the module: the module's own page and the monitoring tab's signing page.</summary>
    public class EvronoPagesTests
    {
        [Fact]
        public void The_module_pages_are_in_its_web_root()
        {
            var root = new valvinia.mod.evrono.Module().ПутьКВебРесурсам();
            foreach (var page in new[] { "index.html", "index-sign.html" })
            {
                Assert.True(File.Exists(Path.Combine(root, "abrd", page)), page);
            }
        }
    }
}
