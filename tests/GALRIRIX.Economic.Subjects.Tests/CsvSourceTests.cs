using System.IO;
using System.Linq;
using System.Text;
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Import.CSV_AO;
using GALRIRIX.Economic.Import.CSVTools;
using Xunit;

namespace GALRIRIX.Economic.Subjects.Tests
{
    /// <summary>
    /// The CSV source of the import wizard on a file as spreadsheet programs save it.
    /// </summary>
    public class CsvSourceTests
    {
        [Fact]
        public void Utf8FileWithByteOrderMarkAndUnclosedQuoteGivesPlainFields()
        {
            string file = Path.GetTempFileName();
            File.WriteAllText(file, "ООО Ромашка;\"\r\nИП Иванов;ivanov@mail.ru\r\n", new UTF8Encoding(true));
            try
            {
                using (var reader = new CSVReader(file, new CSVProperties { Delimiter = ';', EndString = '"', Encoding = "utf-8" }))
                {
                    var rows = reader.GetRows().Cast<ISourceRow>().Select(r => r.GetColumnValue(0) + "|" + r.GetColumnValue(1)).ToArray();
                    Assert.Equal(new[] { "ООО Ромашка|", "ИП Иванов|ivanov@mail.ru" }, rows);
                }
            }
            finally { File.Delete(file); }
        }
    }
}
