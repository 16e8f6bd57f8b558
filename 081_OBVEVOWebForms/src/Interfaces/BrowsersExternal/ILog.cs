namespace OBVEVO.WebForms.Interfaces.BrowsersExternal
{
    /// <summary>
    /// Интерфейс для записи событий
    /// </summary>
    public interface ILog
    {
        /// <summary>
        /// The exception arrives as text, not as an Exception object.
        /// </summary>
        void LogError(string message, string exeption);

        void LogDebug(string message);

        void LogInfo(string message);
    }
}
