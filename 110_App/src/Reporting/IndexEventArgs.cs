/*
 * Event data carrying one integer index.
 */
using System;

namespace Reporting
{
    public class IndexEventArgs : EventArgs
    {
        public int Index;

        public IndexEventArgs(int index)
        {
            Index = index;
        }
    }
}
