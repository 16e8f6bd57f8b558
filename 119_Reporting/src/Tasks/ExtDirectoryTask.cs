namespace Tasks
{
    using System;
    using System.IO;
    using log4net;

    /// <summary>
    /// Список файлов в папках установки
    /// </summary>
    public class ExtDirectoryTask : ReportTask
    {
        /// <summary>
        /// логгер
        /// </summary>
        private readonly ILog Log = LogManager.GetLogger(typeof(ExtDirectoryTask));

        /// <summary>
        /// Initializes a new instance of the <see cref="ExtDirectoryTask" /> class.
        /// </summary>
        /// <param name="outputDirectory">The output directory.</param>
        public ExtDirectoryTask(string outputDirectory)
            : base(outputDirectory)
        {
        }

        /// <summary>
        /// рекурсия
        /// </summary>
        /// <param name="path">The directory.</param>
        /// <param name="writer">The writer.</param>
        private void ListDirectory(string path, StreamWriter writer)
        {
            foreach (string s in Directory.GetDirectories(path))
            {
                writer.WriteLine(s);
                this.ListDirectory(s, writer);
            }

            foreach (string s in Directory.GetFiles(path))
            {
                writer.WriteLine(s);
            }
        }

        /// <summary>
        /// Writes this instance.
        /// </summary>
        public override void Run()
        {
            try
            {
                using (StreamWriter fs = new StreamWriter(Path.Combine(this.OutputDirectory, "ExtDir.txt"), false, System.Text.Encoding.UTF8))
                {
                    if (Directory.Exists(@"C:\Program Files (x86)\RussianIT\"))
                    {
                        this.ListDirectory(@"C:\Program Files (x86)\RussianIT\", fs);
                    }

                    if (Directory.Exists(@"C:\Program Files\EvvoTo\"))
                    {
                        this.ListDirectory(@"C:\Program Files\EvvoTo\", fs);
                    }
                }
            }
            catch (Exception e)
            {
                this.Log.Error(e);
            }
        }
    }
}
