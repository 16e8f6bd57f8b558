namespace OBVEVO.Domain.BackgroundTasks
{
    /// <summary>
    /// Класс содержит необходимые для работы именованной трубы данные, а именно имя и тип сообщения
    /// </summary>
    public class BackgroundTasksPipeMessage
    {
        /// <summary>
        /// Имя приложения - для перезапуска несколько консольных приложений перезапустится при обновлении приложения
        /// </summary>
        public const string APP_NAME_EXE = "AMA.BackgroundTasks.ConsoleApp.exe";

        /// <summary>
        /// Имя по которому будет создаваться/подключаться именованная труба
        /// </summary>
        public const string PIPE_NAME = "AMABackgroundTasksConsoleApp";

        /// <summary>
        /// Тип сообщения
        /// </summary>
        public BackgroundTasksPipeEventType EventType { get; set; }
        /// <summary>
        /// Данные выполняемой операции,
        /// Зависит от типа сообщения
        /// </summary>
        public string JsonPayload { get; set; }
        
    }
}
