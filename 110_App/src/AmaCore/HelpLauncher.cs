/*
 * Opens a help file through the native HtmlHelp call, showing its table of contents, its index or
 * a numbered context topic. Both public methods first check that the file at the configured path
 * exists. If it does not, they warn the user over the main form and open nothing. HelpTopicId and
 * HelpWindowType only hold numeric values that callers may pass along.
 */
using App.Resources;
using Microsoft.VisualBasic;
using System;
using System.Data.Odbc;
using System.IO;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using System.Windows.Forms.VisualStyles;

namespace AmaCore
{
    [ComVisible(true)]
    public sealed class HelpLauncher
    {
        /// <summary>
        /// Members without an explicit value count up from the one before, so Topic2002 is 2002,
        /// AppPaths is 3023 and NativeHelpApi is 3039. Those two names are just values in the 3001
        /// sequence.
        /// </summary>
        public enum HelpTopicId
        {
            Topic2001 = 2001,
            Topic2002,
            Topic2003,
            Topic3001 = 3001,
            Topic3002,
            Topic3003,
            Topic3004,
            Topic3005,
            Topic3006,
            Topic3007,
            Topic3008,
            Topic3009,
            Topic3010,
            Topic3011,
            Topic3012,
            Topic3013,
            Topic3014,
            Topic3015,
            Topic3016,
            Topic3017,
            Topic3018,
            Topic3019,
            Topic3020,
            Topic3021,
            Topic3022,
            AppPaths,
            Topic3024,
            Topic3025,
            Topic3026,
            Topic3027,
            Topic3028,
            Topic3029,
            Topic3030,
            Topic3031,
            Topic3032,
            Topic3033,
            Topic3034,
            Topic3035,
            Topic3036,
            Topic3037,
            Topic3038,
            NativeHelpApi,
            Topic3040,
            Topic3041,
            Topic3042,
            Topic3043,
            Topic3044,
            Topic3045,
            Topic3046,
            Topic3047,
            Topic3048,
            Topic3049,
            Topic3050,
            Topic3051,
            Topic3052,
            Topic3053
        }
        public enum HelpWindowType
        {
            Window1001 = 1001
        }
        /// <summary>
        /// Returns true only when the file exists. Otherwise it shows a warning owned by the main
        /// form, ending with the missing path, and returns false. The path is read again on every
        /// call, so a changed setting takes effect at once.
        /// </summary>
        private static bool HelpFileExists()
        {
            bool result;
            if (File.Exists(AppConfig.k().AppConfigPath()))
            {
                result = true;
            }
            else
            {
                MessageDisplay.ShowWarning(AppContextHolder.Context().MainForm, StringTable.ni() + AppConfig.k().AppConfigPath());
                result = false;
            }
            return result;
        }
        public static void ShowHelp(HelpNavigator navigator)
        {
            if (HelpFileExists())
            {
                // Starts as the table of contents, so any navigator other than Index, such as Find
                // or Topic, still opens the contents view.
                NativeMethods.HTMLHelpCommand command = NativeMethods.HTMLHelpCommand.HH_DISPLAY_TOC;
                switch (navigator)
                {
                    case HelpNavigator.TableOfContents:
                        command = NativeMethods.HTMLHelpCommand.HH_DISPLAY_TOC;
                        break;
                    case HelpNavigator.Index:
                        command = NativeMethods.HTMLHelpCommand.HH_DISPLAY_INDEX;
                        break;
                }
                // The value HtmlHelp returns is ignored, so a failure inside the help viewer is
                // not reported here.
                NativeMethods.HtmlHelp(IntPtr.Zero, AppConfig.k().AppConfigPath(), (int)command, 0);
            }
        }
        public static void ShowHelpTopic(int topicId)
        {
            if (HelpFileExists())
            {
                // With HH_HELP_CONTEXT the last argument is a context id. topicId must therefore
                // match a number mapped in the help file, for example 3023 for
                // HelpTopicId.AppPaths.
                NativeMethods.HtmlHelp(IntPtr.Zero, AppConfig.k().AppConfigPath(), (int)NativeMethods.HTMLHelpCommand.HH_HELP_CONTEXT, topicId);
            }
        }
    }

}
