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
