/*
 * Maps a task's resource name to a library name from the string table, logs that name, and shows a
 * message box when the check returns false. Names matching ResourceName1 to ResourceName5 return
 * false, while ResourceName6 to ResourceName9 and any unknown name return true. Validate is the
 * entry point; ShowMissingLibraryMessage is called only from it.
 */
namespace App.Appointments
{
    /// <summary>
    /// Класс управления внешними ресурсами
    /// </summary>
    internal class FileValidator
    {
        private static log4net.ILog _log = log4net.LogManager.GetLogger(typeof(FileValidator));

        /// <summary>
        /// Проверка зависимостей
        /// </summary>
        public static bool Validate(global::App.Elements.SpreadsheetDocument2 p_Task)
        {
            string t_rfName = p_Task.ResourceName;
            // Stays empty when no name matches, so the debug log then receives an empty string.
            string t_dllName = string.Empty;

            // The false default is kept only by the first five branches, which set just the
            // library name.
            bool t_resuld = false;

            // String == compares ordinally and case-sensitively; branches are tried in order, so
            // the first equal table entry wins.
            if (t_rfName == App.Resources.StringTable.ResourceName1())
            {
                t_dllName = App.Resources.StringTable.ResourceLibrary1();
            }
            else if (t_rfName == App.Resources.StringTable.ResourceName2())
            {
                t_dllName = App.Resources.StringTable.ResourceLibrary2();
            }
            else if (t_rfName == App.Resources.StringTable.ResourceName3())
            {
                t_dllName = App.Resources.StringTable.ResourceLibrary3();
            }
            else if (t_rfName == App.Resources.StringTable.ResourceName4())
            {
                t_dllName = App.Resources.StringTable.ResourceLibrary4();
            }
            else if (t_rfName == App.Resources.StringTable.ResourceName5())
            {
                t_dllName = App.Resources.StringTable.ResourceLibrary5();
            }
            else if (t_rfName == App.Resources.StringTable.ResourceName6())
            {
                t_dllName = App.Resources.StringTable.ResourceLibrary6();
                t_resuld = true;
            }
            else if (t_rfName == App.Resources.StringTable.ResourceName7())
            {
                t_dllName = App.Resources.StringTable.ResourceLibrary7();
                t_resuld = true;
            }
            else if (t_rfName == App.Resources.StringTable.ResourceName8())
            {
                t_dllName = App.Resources.StringTable.ResourceLibrary8();
                t_resuld = true;
            }
            else if (t_rfName == App.Resources.StringTable.ResourceName9())
            {
                t_dllName = App.Resources.StringTable.ResourceLibrary9();
                t_resuld = true;
            }
            else
            {
                // An unrecognised resource name passes without any library name.
                t_resuld = true;
            }

            // Logging runs for every outcome, before any message box.
            _log.DebugFormat(App.Resources.StringTable.DependencyCheckLogFormat(), t_dllName);

            // The modal box blocks the caller until dismissed.
            if (t_resuld == false)
                ShowMissingLibraryMessage(t_dllName);

            return t_resuld;
        }

        /// <summary>
        /// Отображает сообщение для пользователя
        /// </summary>
        /// <param name="p_NameDLL">Имя библиотеки</param>
        private static void ShowMissingLibraryMessage(string p_NameDLL)
        {
            // The table's format string receives the library name as argument {0}.
            System.Windows.Forms.MessageBox.Show(string.Format(App.Resources.StringTable.MissingLibraryMessageFormat(), p_NameDLL));
        }
    }
}
