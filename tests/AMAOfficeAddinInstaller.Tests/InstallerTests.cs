using System;
using System.IO;
using Xunit;

namespace AMAOfficeAddinInstaller.Tests
{
    /// <summary>
    /// The installer as its command line starts it. RegAsm.exe, CasPol.exe and Word live on Windows
    /// only, so here an install runs through its checks up to the registration and ends in its own
    /// error report.
    /// </summary>
    public class InstallerTests
    {
        [Fact]
        public void QuietInstallWithoutRegAsmReportsItAndExitsWithError()
        {
            string home = Path.Combine(Path.GetTempPath(), "ama-installer-tests-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(home);
            Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", home);
            Environment.SetEnvironmentVariable("systemroot", home);
            TextWriter console = Console.Out;
            var output = new StringWriter();
            Console.SetOut(output);
            try
            {
                object exitCode = typeof(OfficeAddinInstaller).Assembly.EntryPoint.Invoke(null, new object[] { new[] { "/i", "/q" } });

                Assert.Equal(-1, exitCode);
                Assert.Contains("Регистрация сборки надстройки с помощью RegAsm.exe.", output.ToString());
                Assert.Contains("Файл программы RegAsm.exe не найден", output.ToString());
            }
            finally
            {
                Console.SetOut(console);
                Directory.Delete(home, true);
            }
        }
    }
}
