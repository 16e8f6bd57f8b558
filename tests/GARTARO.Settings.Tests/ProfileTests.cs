using System;
using System.IO;
using GARTARO.Settings;
using Interop.Instruction;
using Xunit;

public class ProfileTests
{
    [Fact]
    public void Profile_file_switches_sections_and_prices_EFRSB_messages_by_date()
    {
        // The user's application-data folder, where the program keeps EvvoTo\AMA\pauProfile.txt.
        var config = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))).FullName;
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", config);
        Directory.CreateDirectory(Path.Combine(config, "EvvoTo", "AMA"));
        File.WriteAllText(Path.Combine(config, "EvvoTo", "AMA", "pauProfile.txt"),
            "{\"AppSettings\":{\"show_rsks\":true,\"bidding.old.disable\":true," +
            "\"elrolor_outcomes_cost\":\"{\\\"01.02.2026\\\":{\\\"company\\\":1200.5,\\\"person\\\":600.25},\\\"01.01.2020\\\":{\\\"company\\\":900,\\\"person\\\":450}}\"}," +
            "\"ЕФРСБ\":{\"Версия_UI\":3}}");

        var settings = CommonSettings.AMASettings;
        Assert.True(settings.IsShowRSKS);
        Assert.True(settings.BiddingOldDisable);
        Assert.False(settings.IsShowEVRONO);
        Assert.Equal(3, settings.EfrsbUiVersion);
        Assert.Equal(1200.5M, settings.ElrolorOutcomesCost[new DateTime(2026, 3, 1)].CompanyCost);
        Assert.Equal(450M, settings.ElrolorOutcomesCost[new DateTime(2025, 12, 31)].PersonCost);
    }

    [Fact]
    public void Help_link_carries_page_id_version_edition_and_token()
    {
        InstructionUrlHelper.Version = "6.2.0";
        InstructionUrlHelper.Edition = "Pro";
        InstructionUrlHelper.Token = null;
        Assert.Equal("https://help.docs.example/ama.php?id=49&version=6.2.0&edition=pro", InstructionUrlHelper.GetUrl(InstructionUrlIds.Instruction_49));
    }
}
