using System.Windows;
using System.Windows.Input;
using DSM.Controls.Windows;
using DigitalSignatureManager.ViewModels;

namespace DigitalSignatureManager.Windows
{
    /// <summary>
    /// Implements event handlers for the UI in the MainWindow.
    /// </summary>
    public partial class MainWindow : Window
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="MainWindow"/> class.
        /// </summary>
        public MainWindow()
        {
            InitializeComponent();
        }

        private void Main_SearchBox_PreviewMouseDown(object sender, MouseButtonEventArgs e)
        {
            // A click anywhere in the grid closes the search drop-down.
            if (DocumentSearch.IsDropDownOpen) { DocumentSearch.IsDropDownOpen = false; }
        }

        private void Main_Loaded(object sender, RoutedEventArgs e)
        {
            // The owner is set before ReEntryCheck, which can open the file dialog or show alerts.
            Message.OwnerWindow = this;
            MainViewModel.ViewModel.ReEntryCheck();
        }
    }
}
