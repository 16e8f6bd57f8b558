using System.Windows.Forms;
using App.Heirs;

namespace App.Core2 {
	/// <summary>
	/// Предоставление удобных методов для отображения справки.
	/// </summary>
	public sealed class HelpService
	{
    /// <summary>
    /// Must be set before any call; every method checks that the file exists first and shows a
    /// warning otherwise.
    /// </summary>
    public static string HelpFilePath;

    /// <summary>
    /// Команда HtmlHelp для показа раздела по его идентификатору (HH_HELP_CONTEXT)
    /// </summary>
    private const HelpNavigator HelpContextCommand = HelpNavigator.TopicId;

		#region [Приватный конструктор]

		/// <summary>
		/// Закрываем конструктор
		/// </summary>
		private HelpService() {}
		#endregion

		#region [Приватные методы]

    /// <summary>
    /// Главное окно текущего процесса
    /// </summary>
    private static Control MainWindow => Control.FromHandle( System.Diagnostics.Process.GetCurrentProcess().MainWindowHandle );

		/// <summary>
		/// Проверяет наличие файла справки
		/// </summary>
		/// <returns></returns>
		private static bool CheckHelpFile() 
		{
			if( System.IO.File.Exists( HelpFilePath ) )
			{
				return true;
			}
      // A null or empty HelpFilePath also ends up here, because File.Exists returns false for it.
      MessageDialogs.ShowWarning( MainWindow, "Не найден файл Справки " + HelpFilePath );
			return false;
		}
		#endregion

		#region [Открытые методы]
		
		/// <param name="navigator"></param>
    public static void ShowHelp( HelpNavigator navigator )
		{
			if( !CheckHelpFile() )
			{
				return;
			}
			Help.ShowHelp( MainWindow, HelpFilePath, navigator );
		}

		/// <param name="control"></param>
		/// <param name="navigator"></param>
    public static void ShowHelp( Control control, HelpNavigator navigator )
		{
			if( !CheckHelpFile() )
			{
				return;
			}
			Help.ShowHelp( control, HelpFilePath, navigator );
		}

		/// <param name="topicID"></param>
    public static void ShowTopic( int topicID )
		{
			if( !CheckHelpFile() )
			{
				return;
			}
			Help.ShowHelp( MainWindow, HelpFilePath, HelpContextCommand, topicID.ToString() );
		}

		/// <param name="control"></param>
		/// <param name="topic"></param>
    public static void ShowTopic( Control control, int topic )
		{
			if( !CheckHelpFile() )
			{
				return;
			}
			Help.ShowHelp( control, HelpFilePath, HelpContextCommand, topic.ToString() );
		}
		#endregion
	}
}
