/*
 * Filters the WebView2 context menu. On a target that is not editable, the menu is marked handled
 * with nothing added, so no menu appears. On an editable target, every item is removed unless its
 * name is one of the listed edit commands.
 */
using Microsoft.Web.WebView2.Core;
using System.Linq;
using System.Windows.Forms;

namespace GARTARO.WebView2Adapter.ContextMenu
{
    public abstract class ContextMenuHandler
    {
        internal virtual void ContextMenuRequested(object sender, CoreWebView2ContextMenuRequestedEventArgs e) { }
    }
    public class TextInputsContextMenuHandler : ContextMenuHandler
    {
        string[] _textFieldContextMenuCommands = new string[] { "undo", "redo", "cut", "copy", "paste", "selectAll" };
        internal override void ContextMenuRequested(object sender, CoreWebView2ContextMenuRequestedEventArgs e)
        {
            if (!e.ContextMenuTarget.IsEditable)
            {
                e.Handled = true;
                return;
            }
            // The loop walks from the end so that RemoveAt does not shift the indexes of items not
            // yet checked.
            for (int i = e.MenuItems.Count - 1; i >= 0; i--)
            {
                if (!_textFieldContextMenuCommands.Contains(e.MenuItems[i].Name))
                {
                    e.MenuItems.RemoveAt(i);
                }
            }
        }
    }
}
