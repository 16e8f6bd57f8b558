using System.IO;
using OBVEVO.Analytics.API;
using Xunit;

namespace OBVEVO.DataExchange.Tests
{
    /// <summary>
    /// 039's analytics browser (Browser.GetErrorUrl) shows its offline page from the program's folder: the page ships in
    /// 039's build output, and so beside every program that references it.
    /// </summary>
    public class AnalyticsPagesTests
    {
        [Fact]
        public void TheOfflinePageIsInTheBuildOutput()
        {
            var folder = Path.GetDirectoryName(typeof(APIStorageLinks).Assembly.Location);
            Assert.True(File.Exists(Path.Combine(folder, APIStorageLinks.PathDisconect)));
        }
    }
}
