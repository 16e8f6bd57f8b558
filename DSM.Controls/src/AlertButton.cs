// DSM.Controls: the signature tool's own control library, missing from the sources; written from
// its callers (133 MainViewModel.Success: a message button with its own action).
using System;
using System.Windows.Controls;

namespace DSM.Controls
{
    /// <summary>
    /// A button of a message window; the window runs <see cref="Action"/> when it is clicked.
    /// </summary>
    public class AlertButton : Button
    {
        public Action Action { get; set; }
    }
}
