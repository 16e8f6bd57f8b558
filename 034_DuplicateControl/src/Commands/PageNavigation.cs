/*
 * Provides the application's window and page navigation as shared static commands. NavigatePage
 * forwards its parameter to the static NavigationService, which must be assigned before navigation
 * does anything. The window commands open a new window and close the one passed as parameter, and
 * the help command keeps at most one help window open.
 */
using DuplicateControl.Utilities;
using DuplicateControl.ViewModels;
using DuplicateControl.Windows;
using System;
using System.Windows;
using System.Windows.Input;
using System.Windows.Navigation;

namespace DuplicateControl.Commands
{
    public static class PageNavigation
    {
        /// <summary>
        /// Null until assigned; while it is null, NavigatePage does nothing.
        /// </summary>
        public static NavigationService NavigationService;

        private static ICommand openStartUpWindow;
        public static ICommand OpenStartUpWindow =>
            openStartUpWindow ?? (openStartUpWindow = new Command(c =>
            {
                StartupWindow startupWind = new StartupWindow();
                startupWind.Show();

                // Returning to the startup window disposes the shared database service and marks
                // the connection as closed.
                DbManager.DbService.Dispose();
                StartupViewModel.ViewModel.DbModel.ConnectionStatus = ConnectionStatus.Closed;

                if (c != null)
                {
                    (c as Window).Close();
                }
            }));

        private static ICommand openMainWindowCommand;
        public static ICommand OpenMainWindow =>
            openMainWindowCommand ?? (openMainWindowCommand = new Command(c =>
            {
                MainWindow mainWind = new MainWindow();
                mainWind.Show();

                if (c != null)
                {
                    (c as Window).Close();
                }
            }));

        private static ICommand navigatePage;

        public static ICommand NavigatePage =>
            navigatePage ?? (navigatePage = new Command(c =>
            {
                if (NavigationService != null)
                    NavigationService.Navigate(c);
            }));

        private static HelpWindow helpWindow;
        private static ICommand openHelpWindow;
        public static ICommand OpenHelpWindow =>
            openHelpWindow ?? (openHelpWindow = new Command(c =>
            {
                // A further request while the help window is open only brings it to the front.
                if (helpWindow == null)
                {
                    helpWindow = new HelpWindow();
                    Window parent = null;

                    if (c != null && c is Window)
                    {
                        parent = c as Window;
                    }

                    // On close, focus goes back to the window that asked for help, and the field
                    // is cleared so the next request creates a fresh window.
                    helpWindow.Closed += new EventHandler((o, ea) =>
                    {
                        if (parent != null)
                        {
                            parent.Activate();
                        }

                        helpWindow = null;
                    });

                    helpWindow.Show();
                }
                else
                {
                    helpWindow.Activate();
                }
            }));
    }
}
