using GARTARO.NameDeclension.Core;
using GARTARO.NameDeclension.Core.MorpherDeclension;
using OBVEVO.Domain.Declension;
using Xunit;

public class DeclensionTests
{
    [Fact]
    public void Court_name_is_declined_by_its_head_and_keeps_the_place_it_sits_in()
    {
        var decliner = DeclinerFactory.CreateForString(null);
        var court = decliner.GetDeclension("Арбитражный суд Краснодарского края");
        Assert.Equal("Арбитражного суда Краснодарского края", court.Genitive);
        Assert.Equal("Арбитражным судом Краснодарского края", court.Ablative);
        // Whole names from the court dictionary, whatever their letter case.
        Assert.Equal("Верховному Суду Российской Федерации", DeclensionUtils.GetTextToPadezh("верховный суд российской федерации", Padezh.Dative));
        // Quoted names and listed abbreviations stay as written.
        Assert.Equal("ИФНС России по г. Москве", DeclensionUtils.GetTextToPadezh("ИФНС России по г. Москве", Padezh.Genitive));
    }

    [Fact]
    public void Person_name_is_declined_by_parts_into_full_and_short_forms()
    {
        var info = DeclinerFactory.CreateForPerson().GetDeclensionByName("Петрова", "Анна", "Сергеевна", true);
        Assert.Equal("Петровой Анны Сергеевны", info.GetFullName(Padezh.Genitive));
        Assert.Equal("Петровой А.С.", info.GetShortName(Padezh.Dative));

        var decliner = DeclinerFactory.CreateForString(null);
        Assert.Equal("И.И. Иванову", decliner.GetDeclension("Иванов Иван Иванович", true, true, false, true).Dative);
        Assert.Equal("Иванова Ивана Ивановича", ExclusionWordsName.GetFIOToPadezh("Иванов Иван Иванович", Padezh.Genitive, false));
    }
}
