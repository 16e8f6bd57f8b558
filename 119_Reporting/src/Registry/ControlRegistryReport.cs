namespace Registry
{
    using System;
    using System.IO;
    using log4net;
    using Tasks;

    /// <summary>
    /// класс выгружает ветку реестра Control
    /// </summary>
    public class ControlRegistryReport : ReportTask
    {
        /// <summary>
        /// путь до ключа, который читем из реестра
        /// </summary>
        private const string KeyPath = @"SYSTEM\CurrentControlSet\Control";

        /// <summary>
        /// The logger
        /// </summary>
        private readonly ILog Log = LogManager.GetLogger(typeof(ControlRegistryReport));

        /// <summary>
        /// Initializes a new instance of the <see cref="ControlRegistryReport" /> class.
        /// </summary>
        /// <param name="outputDirectory">The output directory.</param>
        public ControlRegistryReport(string outputDirectory)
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
            try
            {
                writer.WriteLine(string.Format("[{0}\\{1}]", "HKEY_LOCAL_MACHINE", key));
                foreach (string subKeyName in Microsoft.Win32.Registry.LocalMachine.OpenSubKey(key).GetSubKeyNames())
                {
                    this.WriteKey(key + @"\" + subKeyName, writer);
                }

                foreach (string valueName in Microsoft.Win32.Registry.LocalMachine.OpenSubKey(key).GetValueNames())
                {
                    string value = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(key).GetValue(valueName).ToString();
                    writer.WriteLine(string.Format("{0} = {1}", valueName, value));
                }
            }
            catch
            {
            }
        }

        /// <summary>
        /// Writes this instance.
        /// </summary>
        public override void Run()
        {
            try
            {
                using (StreamWriter fs = new StreamWriter(Path.Combine(this.OutputDirectory, "RegKeyControl.txt"), false, System.Text.Encoding.UTF8))
                {
                    this.WriteKey("SYSTEM\\CurrentControlSet\\Control", fs);
                }
            }
            catch (Exception e)
            {
                this.Log.Error(e);
            }
        }
    }
}
