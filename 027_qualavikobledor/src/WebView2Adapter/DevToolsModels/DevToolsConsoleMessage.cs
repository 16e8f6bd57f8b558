/*
 * Holds one console message with its text, source url, line, column and level string.
 */
using System;

namespace qualavik.obledor.WebView2Adapter.DevToolsModels
{
    internal class DevToolsConsoleMessage
    {
        public int column { get; set; }
        public int line { get; set; }
        public string text { get; set; }
        public string url { get; set; }
        public string level { get; set; }
        public MessageLevels LevelValue
        {
            get
            {
                // Any level other than these three, including null, throws when LevelValue is
                // read.
                switch (level)
                {
                    case "log":
                        return MessageLevels.Log;
                    case "warning":
                        return MessageLevels.Warning;
                    case "error":
                        return MessageLevels.Error;
                }

                throw new NotSupportedException("Тип сообщения не поддерживается");
            }
        }
    }
}
