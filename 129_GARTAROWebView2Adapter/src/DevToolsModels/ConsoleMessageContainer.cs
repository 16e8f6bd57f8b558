using System;

namespace GARTARO.WebView2Adapter.DevToolsModels
{
	/// <summary>
	/// Контейнер сообщения консоли
	/// </summary>
	class DevToolsConsoleMessageContainer
	{
		/// <summary>
		/// Сообщение консолм
		/// </summary>
		public DevToolsConsoleMessage message { get; set; }
	}

	/// <summary>
	/// Сообщение консоли
	/// </summary>
	class DevToolsConsoleMessage
	{
		/// <summary>
		/// Колонка сообщения ошибки
		/// </summary>
		public int column { get; set; }

		/// <summary>
		/// Строка сообщения ошибки
		/// </summary>
		public int line { get; set; }

		/// <summary>
		/// Текст сообщения
		/// </summary>
		public string text { get; set; }

		/// <summary>
		/// Путь
		/// </summary>
		public string url { get; set; }

		/// <summary>
		/// Уровень сообщения
		/// </summary>
		public string level { get; set; }


		/// <summary>
		/// Уровень сообщения
		/// </summary>
		public MessageLevels LevelValue
		{
			// Unlike the warning model, "verbose" is not mapped here and throws, as do null and
			// unknown levels.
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
				}

				throw new NotSupportedException("Тип сообщения не поддерживается");
			}
		}
	}

	/// <summary>
	/// Контейнер детальных сообщений
	/// </summary>
	class DevToolsExceptionDetailsContainer
	{
		/// <summary>
		/// Детальное сообщение
		/// </summary>
		public DevToolsExceptionDetails exceptionDetails { get; set; }
	}

	/// <summary>
	/// Детальное сообщение консоли
	/// </summary>
	class DevToolsExceptionDetails
	{
		/// <summary>
		/// Путь
		/// </summary>
		public string url { get; set; }

		/// <summary>
		/// Линия ошибки
		/// </summary>
		public int lineNumber { get; set; }

		/// <summary>
		/// Колонка ошибки
		/// </summary>
		public int columnNumber { get; set; }

		/// <summary>
		/// Сообщение об ошибке
		/// </summary>
		public DevToolsErrorMessage exception { get; set; }
	}

	/// <summary>
	/// Сообщение об ошибке из Edge Developer Tools
	/// </summary>
	class DevToolsErrorMessage
	{
		/// <summary>
		/// Description
		/// </summary>
		public string description { get; set; }

		/// <summary>
		/// Value
		/// </summary>
		public string value { get; set; }
	}
}
