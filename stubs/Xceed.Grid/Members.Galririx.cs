// Stand-in for Xceed.Grid (see GridControl.cs): members that GALRIRIX.Merger (057) calls.
using System.Windows.Forms;

namespace Xceed.Grid
{
    public partial class GridControl
    {
        /// <summary>Whether the grid takes the focus and a selection.</summary>
        public new bool CanSelect
        {
            get => base.CanSelect;
            set => SetStyle(ControlStyles.Selectable, value);
        }
    }
}
