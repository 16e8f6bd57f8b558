namespace Tasks
{
    /// <summary>
    /// Базовый класс задачи сбора информации
    /// </summary>
    public abstract class ReportTask
    {
        /// <summary>
        /// директория для сбора информации
        /// </summary>
        protected readonly string OutputDirectory;

        /// <summary>
        /// Initializes a new instance of the <see cref="ReportTask" /> class.
        /// </summary>
        /// <param name="outputDirectory">The output directory.</param>
        public ReportTask(string outputDirectory)
        {
            this.OutputDirectory = outputDirectory;
        }

        /// <summary>
        /// Writes this instance.
        /// </summary>
        public abstract void Run();
    }
}
