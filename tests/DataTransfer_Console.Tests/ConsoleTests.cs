using System;
using System.Diagnostics;
using System.IO;
using Xunit;

/// <summary>The data-exchange console started as the program is, with its key=value arguments.</summary>
public class ConsoleTests
{
    [Fact]
    public void RunThatCannotStartEndsWithItsErrorReportAndErrorExitCode()
    {
        var settings = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") + ".json");
        var console = Process.Start(new ProcessStartInfo("mono",
            $"DataTransfer_Console.exe dtsettingspath={settings} datamarturl=http://localhost:1 fmpath={Path.GetTempPath()}")
        {
            WorkingDirectory = AppContext.BaseDirectory,
            UseShellExecute = false,
            RedirectStandardOutput = true,
            RedirectStandardError = true
        });
        var output = console.StandardOutput.ReadToEndAsync();
        var error = console.StandardError.ReadToEnd();
        Assert.True(console.WaitForExit(60000));
        output.Wait();

        Assert.NotEqual(0, console.ExitCode);
        Assert.Contains("string data is not part of the sources", output.Result + error);
    }
}
