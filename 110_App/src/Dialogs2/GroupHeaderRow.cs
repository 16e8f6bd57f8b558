/*
 * Group header row that draws a collapse toggle, the group title, a count, a coloured suffix and
 * two optional hover actions, and routes clicks to them. Each paint first lays out rectangles for
 * every part and then draws into them; hover styling and clicks later test those same rectangles
 * against the current pointer, so a click acts on the layout from the last paint. Pointer moves
 * and leaves call RefreshRectangles so hover drawing keeps up. A click on the left action raises
 * the primary callback, one on the right action raises the secondary callback, and one anywhere
 * else toggles the group when toggling is enabled.
 */
using System;
using System.Drawing;
using System.Collections.Generic;
using System.Linq;
using Xceed.Grid;
using Microsoft.VisualBasic;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace Dialogs2
{
    [ComVisible(true)]
    public class GroupHeaderRow : GroupManagerRow
    {

        /// <summary>
        /// Callback for a click on the left action; it receives the header row that was clicked.
        /// </summary>
        public delegate void PrimaryClickHandler(GroupHeaderRow row);
        private PrimaryClickHandler primaryClick;

        /// <summary>
        /// The combined delegate is stored only if the field still holds the value it was built
        /// from; otherwise the loop retries with the newer value, so concurrent adds do not lose
        /// handlers.
        /// </summary>
        public void AddPrimaryClick(PrimaryClickHandler handler)
        {
            PrimaryClickHandler current = primaryClick;
            PrimaryClickHandler previous;
            do
            {
                previous = current;
                PrimaryClickHandler combined = (PrimaryClickHandler)Delegate.Combine(previous, handler);
                current = System.Threading.Interlocked.CompareExchange(ref primaryClick, combined, previous);
            }
            while (current != previous);
        }

        /// <summary>
        /// Same compare-and-swap retry using Delegate.Remove; removing a handler that is not
        /// attached leaves the list unchanged.
        /// </summary>
        public void RemovePrimaryClick(PrimaryClickHandler handler)
        {
            PrimaryClickHandler current = primaryClick;
            PrimaryClickHandler previous;
            do
            {
                previous = current;
                PrimaryClickHandler remaining = (PrimaryClickHandler)Delegate.Remove(previous, handler);
                current = System.Threading.Interlocked.CompareExchange(ref primaryClick, remaining, previous);
            }
            while (current != previous);
        }

        public delegate void SecondaryClickHandler(GroupHeaderRow row);
        private SecondaryClickHandler secondaryClick;

        public void AddSecondaryClick(SecondaryClickHandler handler)
        {
            SecondaryClickHandler current = secondaryClick;
            SecondaryClickHandler previous;
            do
            {
                previous = current;
                SecondaryClickHandler combined = (SecondaryClickHandler)Delegate.Combine(previous, handler);
                current = System.Threading.Interlocked.CompareExchange(ref secondaryClick, combined, previous);
            }
            while (current != previous);
        }

        public void RemoveSecondaryClick(SecondaryClickHandler handler)
        {
            SecondaryClickHandler current = secondaryClick;
            SecondaryClickHandler previous;
            do
            {
                previous = current;
                SecondaryClickHandler remaining = (SecondaryClickHandler)Delegate.Remove(previous, handler);
                current = System.Threading.Interlocked.CompareExchange(ref secondaryClick, remaining, previous);
            }
            while (current != previous);
        }

        /// <summary>
        /// Rectangles in row client coordinates, recomputed by LayoutRectangles on every paint and
        /// read by the hover and click tests.
        /// </summary>
        private Rectangle toggleRect;
        private Rectangle titleRect;
        private Rectangle countRect;
        private Rectangle suffixRect;
        private Rectangle leftIconRect;
        private Rectangle leftTextRect;
        private Rectangle rightIconRect;
        private Rectangle rightTextRect;
        private Image leftIcon;
        private Image leftIconHover;
        private Image collapsedIcon;
        private Image expandedIcon;
        private Image rightIcon;
        private Image rightIconHover;
        /// <summary>
        /// Texts and flags set from outside; null or empty texts are measured as zero width and
        /// skipped when drawing.
        /// </summary>
        private string countText;
        private string suffixText;
        private Color suffixColor;
        private string leftText;
        private string rightText;
        private bool showLeftIcon;
        private bool showRightIcon;

        /// <summary>
        /// Set to true by both constructors; when false, the toggle icon is not drawn and clicks
        /// outside the actions do nothing.
        /// </summary>
        private bool toggleEnabled;
        /// <summary>
        /// Loads the icon once and caches it; the other icon getters below follow the same pattern.
        /// </summary>
        private Image GetLeftIcon()
        {
            if (leftIcon == null)
            {
                leftIcon = ImageResources.LoadIcon(App.Resources.StringTable.LeftActionIconName());
            }
            return leftIcon;
        }

        private Image GetLeftIconHover()
        {
            if (leftIconHover == null)
            {
                leftIconHover = ImageResources.LoadIcon(App.Resources.StringTable.LeftActionHoverIconName());
            }
            return leftIconHover;
        }

        private Image GetCollapsedIcon()
        {
            if (collapsedIcon == null)
            {
                collapsedIcon = ImageResources.LoadIcon(App.Resources.StringTable.GroupCollapsedIconName());
            }
            return collapsedIcon;
        }

        private Image GetExpandedIcon()
        {
            if (expandedIcon == null)
            {
                expandedIcon = ImageResources.LoadIcon(App.Resources.StringTable.GroupExpandedIconName());
            }
            return expandedIcon;
        }

        private Image GetRightIcon()
        {
            if (rightIcon == null)
            {
                rightIcon = ImageResources.LoadIcon(App.Resources.StringTable.RightActionIconName());
            }
            return rightIcon;
        }

        private Image GetRightIconHover()
        {
            if (rightIconHover == null)
            {
                rightIconHover = ImageResources.LoadIcon(App.Resources.StringTable.RightActionHoverIconName());
            }
            return rightIconHover;
        }

        public string GetCountText()
        {
            return countText;
        }

        public void SetCountText(string value)
        {
            countText = value;
        }

        public string GetSuffixText()
        {
            return suffixText;
        }

        public void SetSuffixText(string value)
        {
            suffixText = value;
        }

        public Color GetSuffixColor()
        {
            return suffixColor;
        }

        public void SetSuffixColor(Color value)
        {
            suffixColor = value;
        }

        public string GetLeftText()
        {
            return leftText;
        }

        public void SetLeftText(string value)
        {
            leftText = value;
        }

        public string GetRightText()
        {
            return rightText;
        }

        public void SetRightText(string value)
        {
            rightText = value;
        }

        public bool GetShowLeftIcon()
        {
            return showLeftIcon;
        }

        public void SetShowLeftIcon(bool value)
        {
            showLeftIcon = value;
        }

        public bool GetShowRightIcon()
        {
            return showRightIcon;
        }

        public void SetShowRightIcon(bool value)
        {
            showRightIcon = value;
        }

        public bool GetToggleEnabled()
        {
            return toggleEnabled;
        }

        public void SetToggleEnabled(bool value)
        {
            toggleEnabled = value;
        }

        /// <summary>
        /// Grid data rows that belong to this header's group and are shown; a collapsed group
        /// yields an empty list.
        /// </summary>
        private List<Xceed.Grid.DataRow> GetVisibleGroupRows()
        {
            return Enumerable.Cast<Xceed.Grid.DataRow>(ParentGrid.DataRows).Where(delegate (Xceed.Grid.DataRow row)
            {
                return base.ParentGroup.Equals(row.ParentGroup) && !row.ParentGroup.Collapsed && row.Visible;
            })
                                .ToList();
        }

        /// <summary>
        /// Height of the whole group as drawn: this header plus its visible rows plus its footer
        /// rows. Header 22, three rows of 18 and one 20-pixel footer give 96.
        /// </summary>
        private int GetGroupHeight()
        {
            int rowsHeight = 0;
            foreach (Xceed.Grid.DataRow item in GetVisibleGroupRows())
            {
                rowsHeight = checked(rowsHeight + item.Height);
            }
            int footersHeight = 0;
            System.Collections.IEnumerator enumerator = default;
            try
            {
                enumerator = base.ParentGroup.FooterRows.GetEnumerator();
                while (enumerator.MoveNext())
                {
                    Row row = (Row)enumerator.Current;
                    footersHeight = checked(footersHeight + row.Height);
                }
            }
            finally
            {
                if (enumerator is IDisposable)
                {
                    (enumerator as IDisposable).Dispose();
                }
            }
            return checked(base.Height + rowsHeight + footersHeight);
        }

        /// <summary>
        /// Stretches this row's client rectangle down over the group's rows and footers, so the
        /// actions appear while the pointer is anywhere in the group.
        /// </summary>
        private bool IsMouseOverGroup()
        {
            Rectangle area = this.ClientRectangle;
            area.Height = GetGroupHeight();
            return area.Contains(base.PointToClient(Control.MousePosition));
        }

        /// <summary>
        /// Converts the screen pointer position to row coordinates and tests it against the
        /// rectangle from the last layout.
        /// </summary>
        private bool IsMouseOverLeftIcon()
        {
            return leftIconRect.Contains(base.PointToClient(Control.MousePosition));
        }

        private bool IsMouseOverRightIcon()
        {
            return rightIconRect.Contains(base.PointToClient(Control.MousePosition));
        }

        private bool IsMouseOverLeftText()
        {
            return leftTextRect.Contains(base.PointToClient(Control.MousePosition));
        }

        private bool IsMouseOverRightText()
        {
            return rightTextRect.Contains(base.PointToClient(Control.MousePosition));
        }

        /// <summary>
        /// Each pointer move or leave asks the grid to update its rectangles, so the
        /// hover-dependent action drawing follows the pointer.
        /// </summary>
        public GroupHeaderRow()
        {
            base.MouseMove += delegate
            {
                RefreshRectangles();
            };
            base.MouseLeave += delegate
            {
                RefreshRectangles();
            };
            toggleEnabled = true;
        }

        /// <summary>
        /// Used by CreateInstance; it wires the same pointer handlers and enables toggling, but the
        /// texts, flags and click callbacks of the template are not copied here.
        /// </summary>
        public GroupHeaderRow(GroupHeaderRow template) : base(template)
        {
            base.MouseMove += delegate
            {
                RefreshRectangles();
            };
            base.MouseLeave += delegate
            {
                RefreshRectangles();
            };
            toggleEnabled = true;
        }

        /// <summary>
        /// Returns a GroupHeaderRow built from this row, so copies keep this class's painting and
        /// click handling.
        /// </summary>
        protected override Xceed.Grid.Row CreateInstance()
        {
            return new GroupHeaderRow(this);
        }

        public void RefreshRectangles()
        {
            if (ParentGrid != null)
            {
                ParentGrid.UpdateRectangles();
            }
        }

        /// <summary>
        /// Layout runs first because every rectangle drawn here, and every later hover or click
        /// test, comes from it.
        /// </summary>
        protected override void PaintForeground(GridPaintEventArgs e)
        {
            LayoutRectangles(e.Graphics, e.ClientRectangle);

            if (GetToggleEnabled())
            {
                DrawToggleIcon(e, toggleRect);
            }

            DrawText(e, titleRect, base.ParentGroup.Title);
            DrawText(e, countRect, GetCountText());
            DrawSuffixText(e, suffixRect, GetSuffixText());
            if (GetShowLeftIcon())
            {
                DrawLeftAction(e);
            }

            if (GetShowRightIcon())
            {
                DrawRightAction(e);
            }
        }

        /// <summary>
        /// Example with bounds X 0, 300 by 24, expanded icon 9 by 9, left icon 16 by 16, count text
        /// measured 30 and title 100 by 14: the count box is 35 wide at x 265, top is 5, the toggle
        /// sits at (3, 7), the title starts at 13 and is 300 - 13 - 16 - 35 = 236 wide, and the
        /// left icon sits at x 113, y 3.
        /// </summary>
        private void LayoutRectangles(Graphics graphics, Rectangle bounds)
        {
            int countWidth = MeasureTextWidth(graphics, GetCountText());
            int suffixWidth = MeasureTextWidth(graphics, GetSuffixText());
            int titleOffset = checked(GetExpandedIcon().Width + 4);
            SizeF titleSize = graphics.MeasureString(base.ParentGroup.Title, base.Font);
            // Vertical offset shared by the title, count and suffix boxes, centring text of the
            // title's height.
            int top = checked((int)((long)Math.Round((double)(bounds.Height - titleSize.Height)) / 2L));
            toggleRect = new Rectangle(3, checked(bounds.Height - GetExpandedIcon().Height) / 2, GetExpandedIcon().Width, GetExpandedIcon().Height);
            countRect = checked(new Rectangle(bounds.Width - countWidth, top, countWidth, (int)Math.Round(titleSize.Height)));
            titleRect = checked(new Rectangle(bounds.X + titleOffset, top, bounds.Width - titleOffset - GetLeftIcon().Width - countRect.Width, (int)Math.Round(titleSize.Height)));
            // The left icon follows the end of the title text, clamped to the title box when the
            // title is wider than it, and its bottom lines up with the title box's bottom.
            leftIconRect = checked(new Rectangle((int)Math.Round((double)titleRect.X + Math.Min(titleSize.Width, titleRect.Width)), titleRect.Y + titleRect.Height - GetLeftIcon().Height, GetLeftIcon().Width, GetLeftIcon().Height));
            // The suffix starts at the unclamped end of the title text, so a long title pushes it
            // past the title box.
            suffixRect = checked(new Rectangle((int)Math.Round((double)titleRect.X + titleSize.Width), top, suffixWidth, (int)Math.Round(titleSize.Height)));
            int leftTextWidth = 0;
            SizeF leftTextSize;
            if (!string.IsNullOrEmpty(GetLeftText()))
            {
                leftTextSize = graphics.MeasureString(GetLeftText(), base.Font);
                leftTextWidth = checked((int)Math.Round((double)leftTextSize.Width));
            }
            int rightTextWidth = 0;
            if (!string.IsNullOrEmpty(GetRightText()))
            {
                rightTextWidth = checked((int)Math.Round(graphics.MeasureString(GetRightText(), base.Font).Width));
            }
            // Action parts chain left to right: left icon, left text, right icon, right text, each
            // starting where the previous ends, so the right action moves with the left text's
            // width whether or not the left action is shown.
            leftTextRect = new Rectangle(checked(leftIconRect.X + leftIconRect.Width), titleRect.Y, leftTextWidth, titleRect.Height);
            // This y counts from the row top, not from top: title 14 high and icon 16 high give
            // round(-2 / 1.7) = -1.
            rightIconRect = checked(new Rectangle(leftTextRect.X + leftTextRect.Width, (int)Math.Round((double)(titleRect.Height - GetRightIcon().Height) / 1.7), GetRightIcon().Width, GetRightIcon().Height));
            rightTextRect = new Rectangle(checked(rightIconRect.X + rightIconRect.Width), titleRect.Y, rightTextWidth, titleRect.Height);
        }

        /// <summary>
        /// Measured width plus 5 pixels of padding, or 0 for null or empty text.
        /// </summary>
        private int MeasureTextWidth(Graphics graphics, string text)
        {
            int result;
            if (string.IsNullOrEmpty(text))
            {
                result = 0;
            }
            else
            {
                result = checked((int)Math.Round((double)(graphics.MeasureString(text, base.Font).Width + 5f)));
            }
            return result;
        }

        private void DrawText(GridPaintEventArgs e, Rectangle bounds, string text)
        {
            Brush brush;
            using (brush = new SolidBrush(ForeColor))
            {
                DrawText(e, bounds, text, brush, Font);
            }
        }

        private void DrawSuffixText(GridPaintEventArgs e, Rectangle bounds, string text)
        {
            Brush brush;
            using (brush = new SolidBrush(GetSuffixColor()))
            {
                DrawText(e, bounds, text, brush, Font);
            }
        }

        /// <summary>
        /// Null or empty text draws nothing; the row's string format is fetched per call and
        /// disposed after drawing.
        /// </summary>
        private void DrawText(GridPaintEventArgs e, Rectangle bounds, string text, Brush brush, Font font)
        {
            if (!string.IsNullOrEmpty(text))
            {
                StringFormat stringFormatToPaint;
                using (stringFormatToPaint = GetStringFormatToPaint())
                {
                    e.Graphics.DrawString(text, font, brush, bounds, stringFormatToPaint);
                }
            }
        }

        /// <summary>
        /// Interaction.IIf evaluates both arguments, so both icons are loaded; the one matching the
        /// group's state is stretched into the toggle box.
        /// </summary>
        private void DrawToggleIcon(GridPaintEventArgs e, Rectangle bounds)
        {
            Image image = (Image)Interaction.IIf(base.ParentGroup.Collapsed, GetCollapsedIcon(), GetExpandedIcon());
            e.Graphics.DrawImage(image, bounds);
        }

        /// <summary>
        /// Drawn only while the pointer is over the group; hovering the icon or its text switches
        /// to the hover icon and black text, otherwise the normal icon and gray text.
        /// </summary>
        private void DrawLeftAction(GridPaintEventArgs e)
        {
            if (IsMouseOverGroup())
            {
                Image image = (Image)Interaction.IIf(IsMouseOverLeftIcon() || IsMouseOverLeftText(), GetLeftIconHover(), GetLeftIcon());
                Brush brush = (Brush)Interaction.IIf(IsMouseOverLeftIcon() || IsMouseOverLeftText(), Brushes.Black, Brushes.Gray);
                e.Graphics.DrawImage(image, leftIconRect);
                DrawText(e, leftTextRect, GetLeftText(), brush, new Font(Font, FontStyle.Regular));
            }
        }

        private void DrawRightAction(GridPaintEventArgs e)
        {
            if (IsMouseOverGroup())
            {
                Image image = (Image)Interaction.IIf(IsMouseOverRightIcon() || IsMouseOverRightText(), GetRightIconHover(), GetRightIcon());
                Brush brush = (Brush)Interaction.IIf(IsMouseOverRightIcon() || IsMouseOverRightText(), Brushes.Black, Brushes.Gray);
                e.Graphics.DrawImage(image, rightIconRect);
                DrawText(e, rightTextRect, GetRightText(), brush, new Font(Font, FontStyle.Regular));
            }
        }

        /// <summary>
        /// Checks run in priority order: left action, right action, then toggle. Each action counts
        /// only while its show flag is set, and the toggle flips the group on a click anywhere else
        /// on the row, not only on the toggle icon.
        /// </summary>
        protected override void OnClick(EventArgs e)
        {
            if (GetShowLeftIcon() && (IsMouseOverLeftIcon() || IsMouseOverLeftText()))
            {
                RaisePrimaryClick();
            }
            else if (GetShowRightIcon() && (IsMouseOverRightIcon() || IsMouseOverRightText()))
            {
                RaiseSecondaryClick();
            }
            else if (toggleEnabled)
            {
                base.ParentGroup.Collapsed = !base.ParentGroup.Collapsed;
            }
        }

        private void RaisePrimaryClick()
        {
            // The field is copied to a local first so a concurrent removal cannot null it between
            // the check and the call.
            PrimaryClickHandler primaryClickEvent = primaryClick;
            if (primaryClickEvent != null)
            {
                primaryClickEvent(this);
            }
        }

        private void RaiseSecondaryClick()
        {
            SecondaryClickHandler secondaryClickEvent = secondaryClick;
            if (secondaryClickEvent != null)
            {
                secondaryClickEvent(this);
            }
        }
    }
}
