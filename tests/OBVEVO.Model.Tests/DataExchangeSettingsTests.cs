using GARTARO.Domain;
using OBVEVO.Model.DataExchange;
using Xunit;

/// <summary>The user's data exchange settings as the program keeps them in UserList.data_exchange_settings.</summary>
public class DataExchangeSettingsTests
{
    [Fact]
    public void BackgroundTimesThatAreNoTimesFallBackToTheDefaultsWhileTheFullExchangeIsOn()
    {
        var defaults = new UserDataExchangeSettings();
        var bad = new UserDataExchangeSettings { IsUseBackgroundFull = true, BackgroundFullStartTime = "25:00", BackgroundFullFinishTime = "06:30", ShouldSaveClaims = true };

        var read = DataExchangeSettingsSerializer.DeserializeSettings(DataExchangeSettingsSerializer.SerializeSettings(bad));

        Assert.Equal(defaults.BackgroundFullStartTime, read.BackgroundFullStartTime);
        Assert.Equal(defaults.BackgroundFullFinishTime, read.BackgroundFullFinishTime);
        Assert.True(read.ShouldSaveClaims);

        var off = DataExchangeSettingsSerializer.DeserializeSettings("{\"IsUseBackgroundFull\":false,\"BackgroundFullStartTime\":\"25:00\"}");
        Assert.Equal("25:00", off.BackgroundFullStartTime);
        var good = DataExchangeSettingsSerializer.DeserializeSettings("{\"IsUseBackgroundFull\":true,\"BackgroundFullStartTime\":\"22:15\",\"BackgroundFullFinishTime\":\"05:00\"}");
        Assert.Equal("22:15", good.BackgroundFullStartTime);
        Assert.Equal("", DataExchangeSettingsSerializer.DeserializeSettings("").ContentSyncPath);
    }
}
