/*
 * Drives the startup window: choosing a database file, connecting to the database, and moving on
 * to the main window only after a successful connection. ConnectDb replaces the shared
 * DbManager.DbService and records the outcome in the startup view model's ConnectionStatus, which
 * ContinueCommand reads, so a connect must succeed before continuing is allowed.
 */
using DuplicateControl.Converters;
using DuplicateControl.ViewModels;
using Microsoft.Win32;
using System.IO;
using System.Windows;
using System.Windows.Input;
namespace DuplicateControl.Commands
{
    public static class StartWindowCommands
    {
        #region ConnectDbCommand

        private static ICommand _connectDbCommand;
        public static ICommand ConnectDbCommand
        {
            get
            {
                return _connectDbCommand ?? (_connectDbCommand = new Utilities.Command(c =>
                {
                    try
                    {
                        // On failure ConnectDb has already logged the error and shown the
                        // exception text; this adds a message built from the resulting connection
                        // status.
                        if(!ConnectDb())
                        {
                            MessageBox.Show(ConnectionStatusConverter.ConvertToString(StartupViewModel.ViewModel.DbModel.ConnectionStatus));
                        }
                    }
                    catch (System.Exception)
                    {
                    }
                }));
            }
        }

        #endregion
        #region ContinueCommand

        private static ICommand _continueCommand;
        public static ICommand ContinueCommand
        {
            get
            {
                return _continueCommand ?? (_continueCommand = new Utilities.Command(c =>
                {
                    try
                    {
                        // The command parameter is expected to be the startup window, which is
                        // passed on to OpenMainWindow.
                        var buffWnd = c as Window;
                        // Any status other than Ok only shows the not-connected message, and the
                        // window is not handed on.
                        if (StartupViewModel.ViewModel.DbModel.ConnectionStatus == ConnectionStatus.Ok)
                        {
                            
                            PageNavigation.OpenMainWindow.Execute(buffWnd);
                            return;
                        }
                        
                        MessageBox.Show(Strings.MessageBox_NotConnectDatabase);
                    }
                    catch (System.Exception ex)
                    {
                        // Errors while opening the main window are logged and their text is shown.
                        App.Logger.Error(ex);
                        MessageBox.Show(ex.Message);
                    }
                }));
            }
        }

        #endregion
        #region ExitCommand

        private static ICommand _exitCommand;
        public static ICommand ExitCommand
        {
            get
            {
                return _exitCommand ?? (_exitCommand = new Utilities.Command(c =>
                {
                    Application.Current.Shutdown();
                }));
            }
        }

        #endregion
        #region OpenDbPathDialog

        private static ICommand _openDbPathDialog;
        public static ICommand OpenDbPathDialog
        {
            get
            {
                return _openDbPathDialog ?? (_openDbPathDialog = new Utilities.Command(c =>
                {
                   var openFileDialog = new OpenFileDialog
                   {
                       Multiselect = false,
                       CheckFileExists = true
                   };
                    var result = openFileDialog.ShowDialog();
                    // ShowDialog returns a nullable bool; only true, a confirmed file choice,
                    // updates the path, so cancelling keeps the previous one.
                    if(result == true)
                    {
                        StartupViewModel.ViewModel.DbModel.DbPath = openFileDialog.FileName;
                    }
                }));
            }
        }
        #endregion



        public static bool ConnectDb()
        {
            try
            {
                // The previous service, if any, is disposed before a new one is built from the
                // current settings.
                Utilities.DbManager.DbService?.Dispose();

                // For LiteDB with a blank path, the default path from Strings is made absolute
                // through FileInfo, which resolves it against the current working directory, and
                // is written back to the model.
                if (StartupViewModel.ViewModel.DbModel.GetDbType() == SELRERA.DB.DbTypes.Litedb &&
                    string.IsNullOrWhiteSpace(StartupViewModel.ViewModel.DbModel.DbPath))
                {
                    var buffPath = new FileInfo(Strings.DuplicateControlDbPath);
                    StartupViewModel.ViewModel.DbModel.DbPath = buffPath.FullName;
                }
                Utilities.DbManager.DbService = new SELRERA.BLL.DbServiceManager(StartupViewModel.ViewModel.DbModel,
                StartupViewModel.ViewModel.DbModel.GetDbType());
                
                // Status becomes Ok only after the service was built without throwing.
                StartupViewModel.ViewModel.DbModel.ConnectionStatus = ConnectionStatus.Ok;
                return true;
            }
            catch (System.Exception ex)
            {
                App.Logger.Error(ex);
                // On failure the status becomes DbError, the service is disposed, and the
                // exception text is shown before returning false.
                StartupViewModel.ViewModel.DbModel.ConnectionStatus = ConnectionStatus.DbError;
                Utilities.DbManager.DbService?.Dispose();
                MessageBox.Show(ex.Message);
                return false;
            }
        }
    }
}
