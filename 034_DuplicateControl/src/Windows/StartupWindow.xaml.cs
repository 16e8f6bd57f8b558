using System.Windows;

namespace DuplicateControl.Windows
{
    /// <summary>
    /// First screen: database connection.
    /// </summary>
    public partial class StartupWindow : Window
    {
        public StartupWindow()
        {
            InitializeComponent();
        }
    }
}
