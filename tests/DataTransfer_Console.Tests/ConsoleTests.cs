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

    [Fact]
    public void TransferSettingsAreReadFromTheJsonFileTheProgramWrites()
    {
        var file = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") + ".json");
        var user = Guid.NewGuid();
        File.WriteAllText(file, "{\"UserId\":\"" + user + "\",\"AddElrolorOutcomes\":true,\"IsConfirmedOutcomes\":true,\"Procedures\":[]}");
        try
        {
            var load = Type.GetType("Api.ExchangeProgram, DataTransfer_Console").GetMethod("LoadTransferSettings",
                    System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Static);
            var settings = (OBVEVO.DataExchange.DataTransferSettings)load.Invoke(null, new object[] { file });

            Assert.Equal(user, settings.UserId);
            Assert.True(settings.AddElrolorOutcomes && settings.IsConfirmedOutcomes);
            Assert.False(settings.ShouldSaveClaims);
            Assert.Empty(settings.Procedures);
        }
        finally
        {
            File.Delete(file);
        }
    }

    // The documents the console stores compressed (DocumentGenerator) are read back through
    // ZipHelper.Decompress (DocumentExporter): every byte comes back, the closing tag too.
    [Fact]
    public void CompressedDocumentComesBackWhole()
    {
        var html = System.Text.Encoding.UTF8.GetBytes("<html><body>Отчет</body></html>");

        Assert.Equal(html, AmaCore.ZipHelper.Decompress(AmaCore.ZipHelper.Compress(html)));
    }

    // A view bound to Items shows a filter's result only when the change names Items.
    [Fact]
    public void FilterTellsTheBoundViewThatItemsChanged()
    {
        var view = new App.Data5.SearchableCollection<System.Collections.Generic.KeyValuePair<string, string>>(
            new System.Collections.Generic.Dictionary<string, string> { ["1"] = "Москва", ["2"] = "Тула" }, "Value");
        var changed = new System.Collections.Generic.List<string>();
        view.PropertyChanged += (sender, e) => changed.Add(e.PropertyName);

        view.FilterText = "тул";

        Assert.Contains("Items", changed);
        Assert.Equal("Тула", Assert.Single(view.Items).Value);
    }
}
