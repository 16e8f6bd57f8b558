/*
 * Event arguments that carry a single IEnumItem, set once through the constructor and read back
 * through the AppendEnumItem property.
 */
using System;

namespace GALRIRIX.KmImport
{
    public class AppendEnumItemArgs:EventArgs
    {
        private IEnumItem m_EnumItem;

        public AppendEnumItemArgs(IEnumItem AppendEnumItem) {
            this.m_EnumItem = AppendEnumItem;
        }

        public IEnumItem AppendEnumItem {
            get { return this.m_EnumItem; }
        } // AppendEnumItem
    } // AppendEnumItemArgs
}
