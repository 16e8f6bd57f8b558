/*
 * Runs a search from the main page: the find command copies the main view model's term to the
 * result page view model, navigates to that page, clears the main term and starts the result
 * page's own find command.
 */
using DuplicateControl.Utilities;
using DuplicateControl.ViewModels;
using System.Windows;
using System.Windows.Input;

namespace DuplicateControl.Commands
{
    public static class MainPageCommands
    {
        private static MainViewModel ViewModel = MainViewModel.ViewModel;

        private static ICommand findCommand;
        public static ICommand FindCommand =>
                            findCommand ?? (findCommand = new Command(_ => ExecFind()));

        private static void ExecFind()
        {
            string term = ViewModel.Term;

            // A null or empty term stops here with a message, so no navigation or search takes
            // place.
            if (string.IsNullOrEmpty(term))
            {
                MessageBox.Show(Localization.StringResources.GetString72());
                return;
            }

            ResultPageViewModel.ViewModel.Term = term;

            PageNavigation.NavigatePage.Execute(Application.Current.FindResource(Localization.StringResources.GetString73()));

            ViewModel.Term = string.Empty; // Clear the search phrase
            ResultPageCommands.FindCommand.Execute(null); // Start immediately
        }
    }
}
