using GARTARO.MonitoringProcedures.EFRSB.IntroductionOfTheProcedure.Models;
using Newtonsoft.Json;
using Xunit;

/// <summary>A publications tab row whose manager has a blank first name, as the page receives it.</summary>
public class FioTests
{
    [Fact]
    public void A_blank_first_name_is_left_out_of_the_short_name()
    {
        var row = new TabItemInfo { Manager = new Fio { LastName = "Иванов", FirstName = " ", MiddleName = "Петрович" } };
        Assert.Contains("\"Shortname\":\"Иванов П.\"", JsonConvert.SerializeObject(row));
    }
}
