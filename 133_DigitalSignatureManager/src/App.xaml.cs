/*
 * Reads the startup arguments: the first is a folder and the second is a true/false flag for
 * multi-document mode. With no arguments the app stays in single-document mode. If there is only
 * one argument, or the folder does not exist, it shows an alert and also stays single-document. A
 * valid folder and flag are written to Settings and SessionFlags for MainViewModel to pick up.
 */
using log4net;
using System;
using System.IO;
using System.Linq;
using System.Windows;
using DSM.Controls.Windows;
using DigitalSignatureManager.ViewModels;
using DigitalSignatureManager.Properties;
using Session;

namespace DigitalSignatureManager
{
    /// <summary>
    /// Interaction logic for App.xaml
    /// </summary>
    public partial class App : Application
    {
        internal static readonly ILog Logger = LogManager.GetLogger(global::DigitalSignatureManager.Properties.Resources.LoggerInstanceName);

        // Запускается при запуске основного екземпляра
        private void OnStartup(object sender, StartupEventArgs e)
        {
            var isIntentionalOpening = false;
            SessionFlags.SetMultiDocumentMode(isIntentionalOpening);
            if (!e.Args.Any()) { return; }
            var folderPath = e.Args[0];
            if (e.Args.Count() < 2)
            {
                MainViewModel.ViewModel.Alert(string.Format(custom_messages.FileOpenArbitrFlag, e.Args.Count()));
                return;
            }
            // TryParse leaves the flag false for any text other than true or false, in any letter
            // case, so "1" gives single-document mode.
            bool.TryParse(e.Args[1], out isIntentionalOpening);
            if (Directory.Exists(folderPath))
            {
                Settings.Default.FolderPath = folderPath;
                // MainViewModel's constructor reads this flag in GetDocuments, so the folder's
                // files are listed only if the view model is first created after this point.
                SessionFlags.SetMultiDocumentMode(isIntentionalOpening);
                Settings.Default.Save();
                return;
            }
            MainViewModel.ViewModel.Alert(custom_messages.FileOpenDocumentPath);
        }
        // Запускается при запуске дубликата
        // Используется,чтобы перекинуть фокус с дубликата на оригинал
        private void Current_Activated(object sender, EventArgs e)
        {
            Message.ActivateCurrent();
        }
    }
}
