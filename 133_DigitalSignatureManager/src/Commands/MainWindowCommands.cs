/*
 * Exposes main-window commands that each forward to a method on the static ViewModel member
 * imported from MainViewModel, ignoring the command parameter.
 */
using static DigitalSignatureManager.ViewModels.MainViewModel;
using System.Windows.Input;

namespace DigitalSignatureManager.Commands
{
    public static class MainWindowCommands
    {
        private static ICommand _accept { get; set; } = null;
        /// <summary>
        /// Each command is created on first access and cached; none has a predicate, so all stay
        /// enabled, and ViewModel must be assigned before any of them executes.
        /// </summary>
        public static ICommand Accept => _accept ??
                  (_accept = new Command(c =>
                  {
                      ViewModel.SignDocument();
                  }));

        private static ICommand _showCertInfo { get; set; } = null;
        public static ICommand ShowCertInfo => _showCertInfo ??
                   (_showCertInfo = new Command(c =>
                   {
                       ViewModel.ShowCertificateInfo();
                   }));

        private static ICommand _chooseDoc { get; set; } = null;
        public static ICommand ChooseDoc => _chooseDoc ??
                  (_chooseDoc = new Command(c =>
                  {
                      ViewModel.ChooseDocument();
                  }));

        private static ICommand _openDoc { get; set; } = null;
        public static ICommand OpenDoc => _openDoc ??
                  (_openDoc = new Command(c =>
                  {
                      ViewModel.OpenDoc();
                  }));

        private static ICommand _openStorage { get; set; } = null;
        public static ICommand OpenStorage => _openStorage ??
                  (_openStorage = new Command(c =>
                  {
                      // This command always passes false to OpenStorage, whatever parameter it
                      // receives.
                      ViewModel.OpenStorage(false);
                  }));
    }
}
