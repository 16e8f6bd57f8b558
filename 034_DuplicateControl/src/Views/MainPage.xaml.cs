using System.Windows.Controls;

namespace DuplicateControl.Views
{
    /// <summary>
    /// Start page of the main window: the search phrase.
    /// </summary>
    public partial class MainPage : Page
    {
        public MainPage()
        {
            InitializeComponent();
        }
    }
}
