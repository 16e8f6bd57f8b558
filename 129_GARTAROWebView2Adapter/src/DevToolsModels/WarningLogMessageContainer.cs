using System;

namespace GARTARO.WebView2Adapter.DevToolsModels
{
	/// <summary>
	/// Контейнер сообщения об ошибке
	/// </summary>
	class DevToolsWarningLogMessageContainer
	{
		/// <summary>
		/// Сообщение об ошибке
		/// </summary>
		public DevToolsWarningLogMessage entry { get; set; }
	}

	/// <summary>
	/// Сообщение об ошибке
	/// </summary>
	class DevToolsWarningLogMessage
	{
		/// <summary>
		/// Уровень сообщения
		/// </summary>
		public string level { get; set; }

		/// <summary>
		/// Уровень сообщения
		/// </summary>
		public MessageLevels LevelValue
		{
			// Any level other than these four, including null, throws on read, so callers should
			// read this only for known levels.
			get
			{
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

		/// <summary>
		/// Текст сообщения
		/// </summary>
		public string text { get; set; }

		/// <summary>
		/// Путь
		/// </summary>
		public string url { get; set; }
	}
}
