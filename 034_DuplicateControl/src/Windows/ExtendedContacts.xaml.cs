using System.Windows;

namespace DuplicateControl.Windows
{
    /// <summary>
    /// Records excluded from the merge, each with a button that puts it back.
    /// </summary>
    public partial class ExtendedContacts : Window
    {
        public ExtendedContacts()
        {
            InitializeComponent();
        }
    }
}
