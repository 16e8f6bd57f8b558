using OBVEVO.PDF.Utils.Parser;
using Xunit;

namespace OBVEVO.PDF.Tests
{
    /// <summary>The new-procedure form picks the act that opened the procedure by its title.</summary>
    public class CourtDocNameParserTests
    {
        [Theory]
        [InlineData("Определение о введении наблюдения", true)]
        [InlineData("Решение о признании должника банкротом и открытии конкурсного производства", true)]
        [InlineData("Определение о признании гражданина банкротом и введении реализации имущества", true)]
        [InlineData("Определение о продлении срока реализации имущества", false)]
        [InlineData("Определение о завершении конкурсного производства", false)]
        [InlineData("Определение об отложении судебного разбирательства", false)]
        [InlineData("", false)]
        public void TellsActsThatStartAProcedure(string name, bool expected)
        {
            Assert.Equal(expected, CourtDocNameParser.IsAboutProcedureStart(name));
        }
    }
}
