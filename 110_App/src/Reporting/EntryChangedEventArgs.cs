/*
 * Event data pairing a NamedGroup with an integer index, both set by the constructor.
 */
using System;
using App.Controls2;

namespace Reporting
{
    public class EntryChangedEventArgs : EventArgs
    {
        public int Index;
        public NamedGroup Group;

        public EntryChangedEventArgs(NamedGroup group, int index)
        {
            Index = index;
            Group = group;
        }
    }
}
