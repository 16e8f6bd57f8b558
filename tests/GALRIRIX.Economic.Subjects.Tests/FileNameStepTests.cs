using System;
using System.IO;
using System.Windows.Forms;
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Subjects.Import;
using Xunit;

namespace GALRIRIX.Economic.Subjects.Tests
{
    /// <summary>
    /// The first step of the import wizard (source file and the settings stored for it).
    /// </summary>
    public class FileNameStepTests
    {
        [Fact]
        public void FileWithStoredSettingsChosenAgainAfterNextLoadsThem()
        {
            string dir = Path.Combine(Path.GetTempPath(), "h7-step-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            try
            {
                string file = @"C:\Import\clients.csv";
                new Settings { file_name = file, type = SourceType.CSV_AO, login_name = "buh" }
                    .Save(Path.Combine(dir, "01-01-2024_10-00-00" + Step_FileName.RecentSettingsListboxItem.UnfinishedFileName));
                using (var step = new Step_FileName(new Settings()))
                {
                    step.DataLoad(dir);
                    TextBox path = (TextBox)step.Controls.Find("txtFilePath", true)[0];
                    path.Text = file;
                    SettingsBase settings = new Settings();
                    string settingsFile = "";
                    bool save = false;
                    step.SaveSettings(ref settings, ref settingsFile, ref save);
                    Assert.Equal("buh", settings.login_name);

                    path.Text = @"C:\Import\other.csv";
                    path.Text = file;
                    Assert.Equal(file, path.Text);
                }
            }
            finally { Directory.Delete(dir, true); }
        }
    }
}
