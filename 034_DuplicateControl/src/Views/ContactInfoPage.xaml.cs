using System;
using System.Linq;
using System.Text;
using System.Windows;
using System.Windows.Controls;
using DuplicateControl.Commands;
using DuplicateControl.Utilities;
using DuplicateControl.ViewModels;
using SELRERA.BLL;
using SELRERA.BLL.Utilities;

namespace DuplicateControl.Views
{
    /// <summary>
    /// A contact with the places that refer to it. With OK it only informs; with Yes/No it asks to
    /// confirm the merge prepared on the merge page.
    /// </summary>
    public partial class ContactInfoPage : Page
    {
        public ContactInfoPage(MessageBoxButton buttons)
        {
            InitializeComponent();
            OkButton.Visibility = buttons == MessageBoxButton.OK ? Visibility.Visible : Visibility.Collapsed;
            YesButton.Visibility = NoButton.Visibility = buttons == MessageBoxButton.YesNo ? Visibility.Visible : Visibility.Collapsed;
            DataContextChanged += (s, e) => ShowLinks(e.NewValue as ContactViewModel);
        }

        private void ShowLinks(ContactViewModel model)
        {
            var text = new StringBuilder();
            foreach (var group in model?.Contact?.GroupedLinks ?? Enumerable.Empty<IGrouping<SELRERA.Entity.Entities.Section, string>>().ToList())
            {
                text.AppendLine(group.GetHeaderText());
                foreach (var item in group) { text.AppendLine("    " + item); }
            }
            LinksText.Text = text.ToString();
        }

        private void Back_Click(object sender, RoutedEventArgs e)
        {
            PageNavigation.NavigationService?.GoBack();
        }

        private void Yes_Click(object sender, RoutedEventArgs e)
        {
            var merge = MergePageViewModel.ViewModel;
            try
            {
                MainViewModel.ViewModel.IsPreload = true;
                DbManager.DbService.MergeContacts(merge.ResultModel.Contact, merge.Contacts.Select(c => c.Contact).ToArray());
                MessageBox.Show("Записи объединены.");
                var results = ResultPageViewModel.ViewModel;
                results.Term = results.LastTerm;
                PageNavigation.NavigatePage.Execute(Application.Current.FindResource("ResultPage"));
                ResultPageCommands.FindCommand.Execute(null);
            }
            catch (Exception ex)
            {
                App.Logger.Error(ex);
                MessageBox.Show(ex.Message);
            }
            finally
            {
                MainViewModel.ViewModel.IsPreload = false;
            }
        }
    }
}
