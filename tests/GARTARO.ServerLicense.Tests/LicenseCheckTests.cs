using System;
using System.IO;
using System.Net;
using System.Text;
using GARTARO.ServerLicense;
using GARTARO.ServerLicense.Models;
using Xunit;

/// <summary>
/// The start-up licence check of the program (SLFunctions), which stays in force: the licence
/// server named in the settings is this machine, where nothing answers.
/// </summary>
public class LicenseCheckTests
{
    static LicenseCheckTests()
    {
        var appData = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "gartaroa_licence_" + Guid.NewGuid().ToString("N"))).FullName;
        Environment.SetEnvironmentVariable("APPDATA", appData);
        Directory.CreateDirectory(Path.Combine(appData, "EvvoTo", "AMA"));
        File.WriteAllText(Path.Combine(appData, "EvvoTo", "AMA", "settings.config"),
            "<?xml version=\"1.0\" encoding=\"utf-8\"?><Settings><ServerLicenseUrl>http://127.0.0.1:9/license/</ServerLicenseUrl>" +
            "<TimeoutConnectionForLicense>5000</TimeoutConnectionForLicense></Settings>");
    }

    [Fact]
    public void No_licence_without_the_server_nor_for_another_computer_nor_from_a_forged_envelope()
    {
        var check = new SLFunctions("Pro", "6.200.1");
        Assert.Equal("http://127.0.0.1:9/license/", SLFunctions._url);

        // The server does not answer: the login opens the registration dialog, no licence is taken.
        Assert.Throws<WebException>(() => check.GetLicense("1", "manager@example.test"));
        Assert.False(SLFunctions.licenseParams.useLicenseFromFile);

        var forOtherComputer = new license_unpacked { pcname = "OTHER-PC", edition = "Pro" };
        Assert.False(check.IsValidLicenseFromFile(forOtherComputer, DateTime.Now, 340, "Pro"));

        var forged = Convert.ToBase64String(Encoding.UTF8.GetBytes("{\"license_id\":\"1\"}"));
        Assert.Null(SLFunctions.DecryptLicenseGARTARO(forged, Convert.ToBase64String(new byte[256])));
    }
}
