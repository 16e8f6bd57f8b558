using System;
using System.Diagnostics;
using System.IO;
using System.IO.Compression;
using System.Linq;
using Xunit;

/// <summary>
/// The support-diagnostics packager, started as the program starts UserInfo.exe, over a database
/// made from the schema.
/// </summary>
public class ReportPackagerTests : IClassFixture<SchemaDatabase>
{
    readonly SchemaDatabase _db;

    public ReportPackagerTests(SchemaDatabase db)
    {
        _db = db;
        _db.WriteSettings();
    }

    [Fact]
    public void Packager_leaves_diagnostic_zip_in_temp_with_the_database_tables_and_the_users_settings()
    {
        var temp = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), _db.Name + "_temp")).FullName;
        var start = new ProcessStartInfo("mono", "UserInfo.exe") { WorkingDirectory = AppContext.BaseDirectory, UseShellExecute = false, RedirectStandardOutput = true };
        start.EnvironmentVariables["TMPDIR"] = temp;
        using (var packager = Process.Start(start))
        {
            packager.StandardOutput.ReadToEnd();
            Assert.True(packager.WaitForExit(120000), "the packager did not finish");
        }

        using (var zip = ZipFile.OpenRead(Path.Combine(temp, "diagnostic.zip")))
        {
            string Text(string name)
            {
                using (var reader = new StreamReader(zip.GetEntry(name).Open()))
                    return reader.ReadToEnd();
            }
            Assert.StartsWith("VERSION;", Text("SystemTable.txt").TrimStart('\uFEFF'));
            Assert.Contains("<DBNAME>" + _db.Name + "</DBNAME>", Text("_APPDATA_settings.config"));
            Assert.Contains("copy settings.config", Text("CopyLogs.txt"));
            // The table counts run one after another on the connection the table dumps used.
            Assert.Contains("ActionList 0", Text("StatDB.txt"));
        }
        // The reports' own folder is removed once packed.
        Assert.Equal(new[] { "diagnostic.zip" }, Directory.GetFileSystemEntries(temp).Select(Path.GetFileName).ToArray());
    }
}
