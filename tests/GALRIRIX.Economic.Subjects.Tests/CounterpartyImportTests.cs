using System.Collections;
using System.IO;
using System.Linq;
using System.Text;
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Import.CSVTools;
using GALRIRIX.Economic.Subjects.Import;
using Xunit;

namespace GALRIRIX.Economic.Subjects.Tests
{
    /// <summary>
    /// Counterparty import from a CSV file as the wizard joins its steps: the CSV source of the
    /// chosen file, the parse step with the column formats, then the import into the home.
    /// </summary>
    public class CounterpartyImportTests
    {
        [Fact]
        public void CsvRowsBecomeOrganisationsAndPersonsInTheHome()
        {
            string file = Path.GetTempFileName();
            File.WriteAllText(file,
                "Наименование;ФИО;E-mail\r\n" +
                "ООО \"Ромашка\";;info@romashka.ru\r\n" +
                ";Иванов Иван Петрович;ivanov@mail.ru\r\n", new UTF8Encoding(false));
            try
            {
                var settings = new Settings
                {
                    file_name = file,
                    type = SourceType.CSV_AO,
                    first_line = 1,
                    CsvProperty = new CSVProperties { Delimiter = ';', Encoding = "utf-8" },
                };
                settings.columns = new ArrayList
                {
                    new ColumnFormat("Наименование", new ArrayList { NameFormat.Instance, ShortNameFormat.Instance }, false),
                    new ColumnFormat("ФИО", new ArrayList { LastFirstMiddleNameParser.Instance }, false),
                    new ColumnFormat("E-mail", new ArrayList { EmailFormat.Instance }, false),
                };
                ISource source = new Import.CSV_AO.Specification().CreateSourceBatch(settings).GetSource(0);
                var parse = new Step_ParseRows();
                parse.DataLoad(settings, source, 100);
                parse.DoOkAll();

                var store = new Mock.Home();
                var home = new Smart.Home(store, new Smart.LengthFieldsChecker(new LengthFieldsChecker()));
                new ImporterFromSubjects(home, parse.ParsedSubjects, parse.ParsedSubjects_Count).Do();

                var org = Assert.Single(store.EconomicItems.OfType<ILegalPerson>());
                Assert.Equal("ООО \"Ромашка\"", org.Name);
                Assert.Equal("info@romashka.ru", org.Email);
                var person = Assert.Single(store.EconomicItems.OfType<INaturalPerson>());
                Assert.Equal(new[] { "Иванов", "Иван", "Петрович" }, new[] { person.LastName, person.FirstName, person.MiddleName });
            }
            finally { File.Delete(file); }
        }
            [Fact]
        public void ExportedXmlImportsBackWithTaxCodesAndAddress()
        {
            string file = Path.GetTempFileName();
            try
            {
                var source = new Mock.Home();
                ILegalPerson org = source.AddLegalPerson(null);
                org.Name = "ООО Ромашка";
                org.ShortName = "Ромашка";
                ((IAdditionalDataLegalPerson)org).INN = "7701234567";
                ((IAdditionalDataLegalPerson)org).KPP = "770101001";
                org.Address.City = "Москва";
                org.Address.ZipCode = "101000";
                new ExporterToXMLFile(source, file).Do();

                var target = new Mock.Home();
                new ImporterFromXMLFile(target, file).Do();

                var copy = Assert.Single(target.EconomicItems.OfType<ILegalPerson>());
                Assert.Equal("ООО Ромашка", copy.Name);
                Assert.Equal("7701234567", ((IAdditionalDataLegalPerson)copy).INN);
                Assert.Equal("770101001", ((IAdditionalDataLegalPerson)copy).KPP);
                Assert.Equal("Москва", copy.Address.City);
                Assert.Equal("101000", copy.Address.ZipCode);
            }
            finally { File.Delete(file); }
        }
    }
}
