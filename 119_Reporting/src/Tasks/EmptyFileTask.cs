namespace Tasks
{
    using System;
    using System.IO;
    using log4net;

    /// <summary>
    /// Создает пустой файл по пути задачи
    /// </summary>
    public class EmptyFileTask : ReportTask
    {
        /// <summary>
        /// логгер
        /// </summary>
        private ILog Log = LogManager.GetLogger(typeof(EmptyFileTask));

        /// <summary>
        /// Initializes a new instance of the <see cref="EmptyFileTask" /> class.
        /// </summary>
        /// <param name="outputDirectory">The output directory.</param>
        public EmptyFileTask(string outputDirectory)
            : base(outputDirectory)
        {
        }

        /// <summary>
        /// Writes this instance.
        /// </summary>
        public override void Run()
        {
            try
            {
                using (new StreamWriter(this.OutputDirectory))
                {
                }
            }
            catch (Exception e)
            {
                this.Log.Error(e);
            }
        }
    }
}
