using System.Windows.Controls;

namespace GARTARO.Data.CS.CourtContact.CourtSync
{
    /// <summary>
    /// Interaction logic for SyncCourt.xaml
    /// </summary>
    public partial class SyncCourt : UserControl
    {
        /// <summary>
        /// This view binds to SyncCourtVM, which the hosting dialog sets as the DataContext.
        /// </summary>
        public SyncCourt()
        {
            InitializeComponent();
        }
    }
}
