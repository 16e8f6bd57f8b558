/*
 * Code-behind for a WPF user control whose content comes from its XAML; construction only loads
 * that markup.
 */
#pragma warning disable CA1416 // Проверка совместимости платформы

using System.Windows.Controls;

namespace GARTARO.Data.CS.CourtContact.CourtSync
{
    public partial class SyncCourt : UserControl
    {
        public SyncCourt()
        {
            this.InitializeComponent();
        }
    }
}
