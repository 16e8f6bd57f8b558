using System;
using log4net;
using log4net.Config;

namespace GARTARO.BackgroundTasks.ConsoleApp.Core
{
    /// <summary>
    /// Отвечает за формирование логов
    /// </summary>
    /// <typeparam name="T">Тип логгироуемого объекта</typeparam>
    public class Logs<T> where T: class
    {
        private static readonly ILog Log;

        private static readonly object SyncLock = new object();

        /// <summary>
        /// Runs once per closed generic type, so each T gets its own logger and
        /// XmlConfigurator.Configure is called again for every new T.
        /// </summary>
        static Logs()
        {
            Log = LogManager.GetLogger(typeof(T));
            try
            {
                // A configuration failure is only printed; Log is already assigned, so file
                // logging then depends on log4net's state without configuration.
                XmlConfigurator.Configure();
            }
            catch(Exception ex)
            {
                Console.WriteLine("Ошибка старта log4net: " + ex.Message);
            }
        }

        /// <summary>
        /// Вывод сообщения в консоль
        /// </summary>
        /// <param name="text">Текст сообщения</param>
        public static void ConsoleWriteLine(string text, ConsoleColor color = ConsoleColor.Black)
        {
            // One lock per closed generic type, so it serializes console output only between
            // callers of the same Logs<T>.
            lock(SyncLock)
            {
                // Black is the "no colour" sentinel: colour is left unchanged and not reset, so
                // black text cannot be requested.
                if(color != ConsoleColor.Black)
                    Console.ForegroundColor = color;
                Console.WriteLine(text);
                if(color != ConsoleColor.Black)
                    Console.ResetColor();
            }
        }

        /// <summary>
        /// Вывод информации об ошибки в консоль
        /// </summary>
        /// <param name="message">Сообщение об ошибке</param>
        /// <param name="ex">Объект исключения</param>
        public static void ConsoleError(string message, Exception ex = null)
        {
            // The lock is re-entered by ConsoleWriteLine on the same thread, which Monitor allows,
            // so the red line and the stack trace stay together.
            lock(SyncLock)
            {
                if(!string.IsNullOrEmpty(message))
                    ConsoleWriteLine(message, ConsoleColor.Red);
                if(ex == null)
                    return;
                // Writes the message and then the full exception text to stderr, so the message
                // appears twice.
                Console.Error.WriteLine(ex.Message);
                Console.Error.WriteLine(ex);
            }
        }

        /// <summary>
        /// Выводит информационное сообщение в лог-файл.
        /// </summary>
        /// <param name="message">Текст сообщения</param>
        public static void Info(string message)
        {
            Log?.Info(message);
        }

        /// <summary>
        /// Выводит в лог-файл сообщение, предупреждающее о возможной ошибке.
        /// </summary>
        /// <param name="message">Текст сообщения</param>
        public static void Warn(string message)
        {
            Log?.Warn(message);
        }

        /// <summary>
        /// Выводит в лог-файл информацию об ошибке.
        /// </summary>
        /// <param name="message">Текст сообщения</param>
        /// <param name="ex">Исключение</param>
        public static void Error(string message, Exception ex = null)
        {
            if(ex == null)
                Log?.Error(message);
            else
                Log?.Error(message, ex);
        }

        /// <summary>
        /// Выводит в лог-файл информацию о фатальной ошибке.
        /// </summary>
        /// <param name="message">Текст сообщения</param>
        /// <param name="ex">Исключение</param>
        public static void Fatal(string message, Exception ex = null)
        {
            if(ex == null)
                Log?.Fatal(message);
            else
                Log?.Fatal(message, ex);
        }

        /// <summary>
        /// Лог информационного сообщения в консоль и лог-файл
        /// </summary>
        /// <param name="message">Текст сообщения</param>
        public static void LogInfo(string message, ConsoleColor color = ConsoleColor.Black)
        {
            // File first, then console; a null or empty message is still passed to both.
            Info(message);
            ConsoleWriteLine(message, color);
        }

        /// <summary>
        /// Лог сообщения, предупреждающего о возможной ошибке в консоль и лог-файл
        /// </summary>
        /// <param name="message">Текст сообщения</param>
        public static void LogWarn(string message)
        {
            Warn(message);
            ConsoleWriteLine(message, ConsoleColor.Yellow);
        }

        /// <summary>
        /// Лог сообщения об ошибке в консоль и лог-файл
        /// </summary>
        /// <param name="message">Текст сообщения</param>
        /// <param name="ex">Исключение</param>
        public static void LogError(string message, Exception ex = null)
        {
            Error(message, ex);
            ConsoleError(message, ex);
        }

        /// <summary>
        /// Лог фатальной ошибки в консоль и лог-файл
        /// </summary>
        /// <param name="message">Текст сообщения</param>
        /// <param name="ex">Исключение</param>
        public static void LogFatal(string message, Exception ex = null)
        {
            Fatal(message, ex);
            ConsoleError(message, ex);
        }
    }
}
