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
    /// The CSV source read block by block, as the parsing step of the import wizard reads it.
    /// </summary>
    public class CSVReaderTests
    {
        [Fact]
        public void SecondBlockStartsAtItsOwnLineAfterTheFirstBlockStoppedAtTheBlockSize()
        {
            string file = Path.GetTempFileName();
            File.WriteAllLines(file, Enumerable.Range(1, 300).Select(i => i + ";Контрагент " + i), Encoding.UTF8);
            try
            {
                using (var reader = new CSVReader(file, new CSVProperties { Delimiter = ';', EndString = '"', Encoding = "utf-8" }))
                {
                    var first = reader.GetExactRows(0).Cast<ISourceRow>().Select(r => r.GetColumnValue(0)).Take(200).ToArray();
                    var second = reader.GetExactRows(200).Cast<ISourceRow>().Select(r => r.GetColumnValue(0)).ToArray();
                    Assert.Equal("200", first.Last());
                    Assert.Equal(Enumerable.Range(201, 100).Select(i => i.ToString()), second);
                }
            }
            finally { File.Delete(file); }
        }

        [Fact]
        public void EmptyFileOpensWithNoColumns()
        {
            string file = Path.GetTempFileName();
            try
            {
                using (var reader = new CSVReader(file, new CSVProperties { Delimiter = ';', EndString = '"', Encoding = "utf-8" }))
                {
                    Assert.Empty(reader.GetColumnNames());
                }
            }
            finally { File.Delete(file); }
        }

        [Fact]
        public void AFixedWidthFileIsCutIntoColumnsOfTheSetWidth()
        {
            string file = Path.GetTempFileName();
            File.WriteAllLines(file, new[] { "Код Имя ", "1   Иван", "2   Петр" }, Encoding.UTF8);
            try
            {
                using (var reader = new CSVReader(file, new CSVProperties { Delimiter = ';', EndString = '"', Encoding = "utf-8", WidthColumn = 4 }))
                {
                    Assert.Equal(2, reader.GetColumnNames().Cast<object>().Count());
                    var rows = reader.GetExactRows(1).Cast<ISourceRow>().Select(r => r.GetColumnValue(0) + "|" + r.GetColumnValue(1)).ToArray();
                    Assert.Equal(new[] { "1|Иван", "2|Петр" }, rows);
                }
            }
            finally { File.Delete(file); }
        }
    }
}
