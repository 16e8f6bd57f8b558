// DSM.Controls: the signature tool's own control library, missing from the sources; written from
// its callers (133 MainWindow: a search field whose drop-down the window closes on a click).
using System.Windows.Controls;

namespace DSM.Controls
{
    /// <summary>
    /// Editable search field with a drop-down list.
    /// </summary>
    public class SearchBox : ComboBox
    {
        public SearchBox()
        {
            IsEditable = true;
        }
    }
}
