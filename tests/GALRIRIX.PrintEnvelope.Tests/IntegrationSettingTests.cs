using System;
using System.IO;
using GALRIRIX.PrintEnvelopeAPI;
using Xunit;

namespace GALRIRIX.PrintEnvelope.Tests
{
    /// <summary>
    /// The envelope program is used when the settings window's flag is on: PrintEnvelope reads it
    /// from settings.config, where the settings window saves it.
    /// </summary>
    public class IntegrationSettingTests
    {
        [Fact]
        public void TheSavedSettingTurnsTheIntegrationOn()
        {
            var oldAppData = Environment.GetEnvironmentVariable("APPDATA");
            var appData = Path.Combine(Path.GetTempPath(), "pep-" + Guid.NewGuid().ToString("N"));
            Environment.SetEnvironmentVariable("APPDATA", appData);
            try
            {
                OBVEVO.Common.Settings.Instance.AIntegrationPEP = true;
                OBVEVO.Common.Settings.Instance.Save();
                OBVEVO.Common.Settings.Instance.Reload();
                Assert.True(PrintEnvelopeAPI.PrintEnvelope.IsUseIntegration());
            }
            finally
            {
                Environment.SetEnvironmentVariable("APPDATA", oldAppData);
                OBVEVO.Common.Settings.Instance.Reload();
                Directory.Delete(appData, true);
            }
        }

        [Fact]
        public void VersionsWithTwoDigitPartsMeetTheGatesByTheirOrder()
        {
            var client = new Client();
            Assert.True(client.GetVersion("2.0.15.0") < 2100);
            Assert.True(client.GetVersion("10.0.0.0") >= 2200);
        }
    }
}
