using System;
using System.IO;
using System.Linq;
using OBVEVO.Reports.CS.ReportLib;
using Xunit;

// DocumentFactory and Config are process-wide, and GenerationTests loads its own catalogue into them.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace OBVEVO.Reports.CS.ReportLib.Tests
{
    public class DocumentFactoryTests
    {
        [Fact]
        public void ADocumentWithoutAFormLeavesTheOthersLoaded()
        {
            string dir = Path.Combine(Path.GetTempPath(), "reportlib-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            File.WriteAllText(Path.Combine(dir, "meta-inf.xml"),
                "<documents><document id=\"test::blank\" name=\"Бланк\"><engine>WORD_DOC</engine></document>" +
                "<document id=\"test::letter\" name=\"Письмо\"><form>letter.docx</form><engine>WORD_DOC</engine></document></documents>");
            File.WriteAllText(Path.Combine(dir, "letter.xml"), "<elements><element id=\"ДОЛЖНИК\"/></elements>");
            Config.TheInstance.TplDir = dir;
            DocumentFactory.TheInstance.Reset();

            DocumentFactory.TheInstance.LoadDocumentMetainfo();

            Assert.Equal(new[] { "должник" }, DocumentFactory.TheInstance.GetMetaInfo("test::letter").ElementIdList.Cast<string>());
        }
    }
}
