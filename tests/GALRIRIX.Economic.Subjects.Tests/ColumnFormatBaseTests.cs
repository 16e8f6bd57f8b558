using System.Collections;
using System.IO;
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Subjects.Import;
using Xunit;

namespace GALRIRIX.Economic.Subjects.Tests
{
    /// <summary>
    /// Import settings saved with a column read into a custom field, and loaded again.
    /// </summary>
    public class ColumnFormatBaseTests
    {
        [Fact]
        public void SavedCustomFieldColumnKeepsItsFieldName()
        {
            string file = Path.GetTempFileName();
            try
            {
                var settings = new Settings { type = SourceType.CSV_AO };
                settings.columns.Add(new ColumnFormat("3", new ArrayList { new CustomFieldFormat("Номер договора") }, false));
                settings.Save(file);

                var loaded = (Settings)SettingsBase.Load(file, typeof(Settings));
                Assert.Equal("Номер договора", ((ICellParser)((ColumnFormat)loaded.columns[0]).Parsers[0]).Name);
            }
            finally { File.Delete(file); }
        }
    }
}
