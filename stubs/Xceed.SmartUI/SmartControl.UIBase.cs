// Stand-in for Xceed.SmartUI (see SmartControl.cs): the refresh that OBVEVO.UIBase's toolbar helper asks for
// after changing its items' states.
namespace Xceed.SmartUI
{
    public partial class SmartControl
    {
        /// <summary>Repaints the control; with <paramref name="layout"/> its items are laid out again first.</summary>
        public void Refresh(bool layout)
        {
            if (layout) InvalidateItemLayout();
            Refresh();
        }

        /// <summary>The item under a point of the control (a group's task included), or null.</summary>
        public SmartItem GetItemAtPoint(System.Drawing.Point point) => ItemAt(point);
    }
}
