namespace Program
{
    using System;
    using System.IO;
    using log4net;
    using Tasks;

    /// <summary>
    /// класс проверяет настройки AMA в реестре пользователя
    /// </summary>
    public class AmaSettingsReport : ReportTask
    {
        /// <summary>
        /// путь до ключа, который читем из реестра
        /// </summary>
        private const string KeyPath = @"Software\Evrinex";

        /// <summary>
        /// The logger
        /// </summary>
        private readonly ILog Log = LogManager.GetLogger(typeof(AmaSettingsReport));

        /// <summary>
        /// Initializes a new instance of the <see cref="AmaSettingsReport" /> class.
        /// </summary>
        /// <param name="outputDirectory">The output directory.</param>
        public AmaSettingsReport(string outputDirectory)
            : base(outputDirectory)
        {
        }

        /// <summary>
        /// Проходим по указанному в ключе пути
        /// </summary>
        /// <param name="key">The key.</param>
        /// <param name="writer">The writer.</param>
        private void WriteKey(string key, StreamWriter writer)
        {
            writer.WriteLine(string.Format("[{0}\\{1}]", "HKEY_CURRENT_USER", key));
            foreach (string subKeyName in Microsoft.Win32.Registry.CurrentUser.OpenSubKey(key).GetSubKeyNames())
            {
                this.WriteKey(key + @"\" + subKeyName, writer);
            }

            foreach (string valueName in Microsoft.Win32.Registry.CurrentUser.OpenSubKey(key).GetValueNames())
            {
                string value = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(key).GetValue(valueName).ToString();
                writer.WriteLine(string.Format("{0} = {1}", valueName, value));
            }
        }

        /// <summary>
        /// Writes this instance.
        /// </summary>
        public override void Run()
        {
            try
            {
                using (StreamWriter fs = new StreamWriter(Path.Combine(this.OutputDirectory, "RegKeySettingsAMA.txt"), false, System.Text.Encoding.UTF8))
                {
                    this.WriteKey("", fs);
                }
            }
            catch (Exception e)
            {
                this.Log.Error(e);
            }
        }
    }
}
