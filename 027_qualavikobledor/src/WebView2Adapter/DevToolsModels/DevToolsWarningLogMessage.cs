/*
 * Holds a log entry's level, text and source url, and maps the level string to MessageLevels.
 */
using System;

namespace qualavik.obledor.WebView2Adapter.DevToolsModels
{
    internal class DevToolsWarningLogMessage
    {
        public string level { get; set; }

        public MessageLevels LevelValue
        {
            get
            {
                // This mapping also accepts "verbose"; any other value, null included, throws on
                // read.
                switch (level)
                {
                    case "log":
                        return MessageLevels.Log;
                    case "warning":
                        return MessageLevels.Warning;
                    case "error":
                        return MessageLevels.Error;
                    case "verbose":
                        return MessageLevels.Verbose;
                }

                throw new NotSupportedException("Тип сообщения не поддерживается");
            }
        }

        public string text { get; set; }
        public string url { get; set; }
    }
}
