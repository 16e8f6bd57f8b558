/*
 * Windows Forms base dialog whose subclasses override State, which returns null here, and Reload,
 * which does nothing here.
 */
using System.Windows.Forms;

namespace Dialogs2
{
    [System.Runtime.InteropServices.ComVisible(true)]
    public class BaseDialog : Form
    {

        #region Function
        public virtual IRowSource State
        {
            get { return null; }
        }

        public virtual void Reload() { }

        #endregion
    }
}
