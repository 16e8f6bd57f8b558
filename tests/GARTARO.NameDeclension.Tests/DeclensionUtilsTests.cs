using GARTARO.NameDeclension.Core;
using OBVEVO.Domain.Declension;
using Xunit;

public class DeclensionUtilsTests
{
    [Fact]
    public void Listed_abbreviation_inside_a_longer_word_leaves_that_word_whole()
    {
        // "ИП" is listed and also stands inside "ФИЛИППОВ"; the name is still declined.
        Assert.Equal("ИП ФИЛИППОВА ИВАНА ПЕТРОВИЧА", DeclensionUtils.GetTextToPadezh("ИП ФИЛИППОВ ИВАН ПЕТРОВИЧ", Padezh.Genitive));
    }
}
