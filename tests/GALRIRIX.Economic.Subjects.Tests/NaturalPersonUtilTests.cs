using System.IO;
using System.Linq;
using System.Text;
using Xunit;

namespace GALRIRIX.Economic.Subjects.Tests
{
    public class NaturalPersonUtilTests
    {
        [Fact]
        public void EmptyFieldsLoseNoValueAndEndNoRecordEarly()
        {
            string file = Path.GetTempFileName();
            File.WriteAllText(file, "<EconomicMembers>" +
                "<NaturalPerson><LastName>Иванов</LastName><MiddleName /><FirstName>Иван</FirstName><Under /></NaturalPerson>" +
                "<NaturalPerson><LastName>Петров</LastName><MiddleName /><FirstName>Пётр</FirstName><Under /></NaturalPerson>" +
                "</EconomicMembers>", new UTF8Encoding(false));
            try
            {
                var target = new Mock.Home();
                new ImporterFromXMLFile(target, file).Do();

                var persons = target.EconomicItems.OfType<INaturalPerson>();
                Assert.Equal(new[] { "Иванов Иван", "Петров Пётр" }, persons.Select(p => p.LastName + " " + p.FirstName));
            }
            finally { File.Delete(file); }
        }
    }
}
