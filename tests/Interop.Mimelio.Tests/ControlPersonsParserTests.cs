using System.Linq;
using Interop.Mimelio.Subsidiary;
using Xunit;

namespace Interop.Mimelio.Tests
{
    /// <summary>
    /// The register extract's persons: each person named twice with the same INN is listed once.
    /// </summary>
    public class ControlPersonsParserTests
    {
        private static string Official(string lastname, string firstname)
        {
            return "<СведДолжнФЛ><ГРНДатаПерв ДатаЗаписи=\"2015-03-20\"/><СвФЛ Фамилия=\"" + lastname + "\" Имя=\"" + firstname + "\"/>"
                + "<СвДолжн НаимДолжн=\"Директор\"/></СведДолжнФЛ>";
        }

        [Fact]
        public void A_person_repeated_after_another_with_the_same_inn_is_listed_once()
        {
            string xml = "<СвЮЛ>" + Official("Андреев", "Антон") + Official("Борисов", "Борис") + Official("Борисов", "Борис") + "</СвЮЛ>";

            var persons = new ControlPersonsParser().GetControlPersons(xml);

            Assert.Equal(new[] { "Андреев", "Борисов" }, persons.Select(p => p.Lastname));
        }
    }
}
