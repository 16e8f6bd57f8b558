using System.Windows.Controls;

namespace DuplicateControl.Views
{
    /// <summary>
    /// Contacts found for the term: the main record, the records to merge, exclusions.
    /// </summary>
    public partial class ResultPage : Page
    {
        public ResultPage()
        {
            InitializeComponent();
        }
    }
}
