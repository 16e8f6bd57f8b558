using GARTARO.NameDeclension.Forms.Forms;
using Newtonsoft.Json;
using OBVEVO.Domain.Declension;
using Xunit;

public class DeclensionFormTests
{
    [Fact]
    public void Declension_form_suggests_the_cases_of_the_entered_name_and_returns_the_saved_ones()
    {
        using (var form = new FormNameDeclension { IsWomen = true })
        {
            var suggested = JsonConvert.DeserializeObject<DeclensionFIOInfo>(
                form.GetDefaultDeclension("{\"lastname\":\"Сидорова\",\"firstname\":\"Мария\",\"middlename\":\"Ивановна\"}"));
            Assert.Equal("Сидоровой", suggested.Genitive.Lastname);
            Assert.Equal("Марией", suggested.Ablative.Firstname);

            suggested.Dative.Lastname = "Сидоровой-Петровой";
            form.SaveData(JsonConvert.SerializeObject(suggested));
            Assert.Equal("Сидоровой-Петровой", form.DeclensionInfo.Dative.Lastname);
            Assert.Equal(suggested.Genitive.Lastname, JsonConvert.DeserializeObject<DeclensionFIOInfo>(form.GetContent()).Genitive.Lastname);
        }
    }
}
