// Stand-in for Xceed.SmartUI.Controls (see ToolBar.cs): what OBVEVO.UIBase's search box and toolbar
// helper use of a toolbar text box and of a combo box's choices.
using System.Windows.Forms;

namespace Xceed.SmartUI.Controls.ToolBar
{
    public partial class TextBoxTool
    {
        /// <summary>The tool is selected while its text box has the focus; selecting it focuses the box.</summary>
        public bool Selected
        {
            get => TextBox.Focused;
            set
            {
                if (value) Select();
                else if (TextBox.Focused && TextBox.FindForm() is Form form) form.ActiveControl = null;
            }
        }

        public void Select() => TextBox.Focus();
    }

    /// <summary>A choice of a combo box tool.</summary>
    public class ComboBoxItem : SmartItem
    {
        public ComboBoxItem() { }

        public ComboBoxItem(string text) : base(text) { }
    }
}
