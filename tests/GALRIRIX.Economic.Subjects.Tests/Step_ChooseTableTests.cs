using System.IO;
using System.Text;
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Import.CSV_AO;
using GALRIRIX.Economic.Import.CSVTools;
using GALRIRIX.Economic.Subjects.Import;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace GALRIRIX.Economic.Subjects.Tests
{
    /// <summary>
    /// The source step of the import wizard, opened with settings saved for a longer file.
    /// </summary>
    public class Step_ChooseTableTests
    {
        [Fact]
        public void SavedFirstLineBeyondTheRowsOfTheFileStopsAtTheLastRow()
        {
            string file = Path.GetTempFileName();
            File.WriteAllText(file, "1;ООО Ромашка\r\n2;ИП Иванов\r\n3;ООО Лютик\r\n", Encoding.UTF8);
            try
            {
                var settings = new Settings { type = SourceType.CSV_AO, file_name = file, first_line = 9 };
                using (var step = new Step_ChooseTable())
                {
                    step.DataLoad(new CSVConnection(file, new CSVProperties { Delimiter = ';', EndString = '"', Encoding = "utf-8" }), settings);
                    step.DataSave(settings);
                    Assert.Equal(2, settings.first_line);
                }
            }
            finally { File.Delete(file); }
        }
    }
}
