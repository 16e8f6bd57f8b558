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
