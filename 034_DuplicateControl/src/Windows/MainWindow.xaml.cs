using System.Windows;
using DuplicateControl.Commands;
using DuplicateControl.Views;

namespace DuplicateControl.Windows
{
    /// <summary>
    /// Main window: a frame whose navigation service the page commands use; it opens on the search page.
    /// </summary>
    public partial class MainWindow : Window
    {
        public MainWindow()
        {
            InitializeComponent();
            PageNavigation.NavigationService = PageFrame.NavigationService;
            PageFrame.Navigate(new MainPage());
        }
    }
}
