/*
 * Event data carrying one string; EntryEditor sends the entered name in it.
 */
using System;

namespace Reporting
{
    public class TextEventArgs : EventArgs
    {
        public string Text;

        public TextEventArgs(string text)
        {
            Text = text;
        }
    }
}
