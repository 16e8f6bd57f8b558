/*
 * Windows Forms dialog shell; its constructor is private, so callers go through Create.
 */
using System.Windows.Forms;

namespace Accounts
{
    /// <summary>
    /// Основная форма
    /// </summary>
    public partial class SyncCourtDialog : Form
    {

        private SyncCourtDialog()
        {
            InitializeComponent();
        }

    }
}
