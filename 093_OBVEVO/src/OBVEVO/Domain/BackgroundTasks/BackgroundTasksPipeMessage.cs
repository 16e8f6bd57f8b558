namespace OBVEVO.Domain.BackgroundTasks
{
    /// <summary>
    /// Канальное сообщение для межпроцессного взаимодействия.
    /// </summary>
    public class BackgroundTasksPipeMessage
    {
        /// <summary>
        /// Имя исполняемого файла консоли.
        /// </summary>
        public const string APP_NAME_EXE = @"AMA.BackgroundTasks.ConsoleApp.exe";
        
        /// <summary>
        /// Имя пайпа для обмена между консолью и родителем.
        /// </summary>
        public const string PIPE_NAME = @"AMABackgroundTasksConsoleApp";

        /// <summary>
        /// Тип события
        /// </summary>
        public BackgroundTasksPipeEventType EventType { get; set; }

        /// <summary>
        /// Данные события в формате JSON.
        /// </summary>
        public string JsonPayload { get; set; }
    }
}
