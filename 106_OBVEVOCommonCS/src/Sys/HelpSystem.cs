using System.Diagnostics;
using System.Windows.Forms;

namespace OBVEVO.Common.CS.Sys
{
    public sealed class HelpSystem
    {

        /// <summary>
        /// Resolves to null when the process has no main window or that window is not a WinForms
        /// control.
        /// </summary>
        private static Control MainForm
        {
            get
            {
                return Control.FromHandle(Process.GetCurrentProcess().MainWindowHandle);
            }
        }

        public static string g_HelpFilePath;	

        private static bool FileExist()
        {

            // Warns the user and skips opening help when the file is missing.
            if (System.IO.File.Exists(HelpSystem.g_HelpFilePath))  return true;
            AlertCS.Warning(HelpSystem.MainForm, "Файл справки не найден:\n\n" + HelpSystem.g_HelpFilePath);
            return false;
        }

        public static void ShowHelp(HelpNavigator val)
        {
            if (!(FileExist())) return;
            Help.ShowHelp(HelpSystem.MainForm ,HelpSystem.g_HelpFilePath, val);
        }

        public static void ShowHelp(Control parent, HelpNavigator val)
        {
            if (!(FileExist())) return;
            Help.ShowHelp(parent,HelpSystem.g_HelpFilePath, val);
        }

        public static void ShowHelp(int contextID)
        {
            if (!(FileExist())) return;
            Help.ShowHelp(HelpSystem.MainForm, HelpSystem.g_HelpFilePath, HelpNavigator.TopicId, contextID.ToString());
        }

        public static void ShowHelp(Control parent, int contextID)
        {
            if (!(FileExist())) return;
            Help.ShowHelp(parent, HelpSystem.g_HelpFilePath, HelpNavigator.TopicId, contextID.ToString());
        }


    private HelpSystem()
    {
    }
  }
}
