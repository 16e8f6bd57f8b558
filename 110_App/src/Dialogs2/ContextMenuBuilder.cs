/*
 * Builds popup menus from MenuEntry trees and paints custom Xceed SmartUI menu and toolbar items.
 * ContextMenuBuilder creates one menu item per entry, recursing into children, asks an
 * IPathResolver whether each leaf is visible and checked, and passes the entry's Name to the
 * resolver when a leaf is clicked. MenuItemPainter and ImageButtonPainter hold the measuring and
 * drawing logic. Each Tool, MenuTool and MixedTool subclass creates one painter in its
 * constructor, passing itself, and forwards CalculateSize and PaintForeground to it. The painters
 * read Text, Font, Image, Tag and mouse state from that item on every call, and cast Tag to
 * MenuEntry.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using Xceed.SmartUI;
using Xceed.SmartUI.Controls.MenuBar;
using Xceed.SmartUI.Controls.ToolBar;
using Xceed.SmartUI.Painters;
using AmaCore;
using App.Quarters;
using App.Resources;
using MenuItem = Xceed.SmartUI.Controls.MenuBar.MenuItem;

namespace Dialogs2
{
    /// <summary>
    /// Holds one entry tree and opens it as a popup menu on demand; the same builder can be shown
    /// repeatedly, and each call builds fresh menu items.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public class ContextMenuBuilder
    {
        private MenuEntry[] entries;
        private IPathResolver resolver;
        /// <summary>
        /// Type used by ImageFactory.LoadEmbeddedImage to find item images; the constructor that
        /// takes a click handler leaves it null.
        /// </summary>
        private Type resourceType;
        /// <summary>
        /// When set, it replaces OnItemClick for every leaf item, so the resolver is then not
        /// called on click by this class.
        /// </summary>
        private SmartItemClickEventHandler clickHandler;

        // Methods
        public ContextMenuBuilder(MenuEntry[] entries, IPathResolver resolver, Type resourceType)
        {
            this.resolver = resolver;
            this.entries = entries;
            this.resourceType = resourceType;
            return;
        }

        public ContextMenuBuilder(MenuEntry[] entries, IPathResolver resolver, SmartItemClickEventHandler clickHandler)
        {
            this.clickHandler = clickHandler;
            this.resolver = resolver;
            this.entries = entries;
            return;
        }

        private Image CreatePlaceholderImage(int size)
        {
            return ImageFactory.CreateCircleImage(Color.Transparent, size, 0);
        }

        /// <summary>
        /// Gives image-less items a transparent placeholder so their text lines up with items that
        /// have images.
        /// </summary>
        private void ApplyPlaceholderImages(MenuItem menu)
        {
            SmartItem[] items = menu.Items.Cast<SmartItem>().ToArray<SmartItem>();
            // A menu with no items gets a height of 0, so no placeholders are set.
            int height = items.Select(item => item.ImageSize.Height).DefaultIfEmpty(0).Max();
            if (height > 0)
            {
                items = items.Where(item => item.Image == null).ToArray<SmartItem>();
                if (items.Any())
                {
                    // Placeholders are half the tallest image height, rounded to even on .5: a
                    // height of 16 gives 8, 15 gives 8, 13 gives 6.
                    height = (int)Math.Round(height / 2d);
                    int index = 0;
                    while (index < items.Length)
                    {
                        items[index].Image = this.CreatePlaceholderImage(height);
                        index += 1;
                    }
                }
            }
        }

        /// <summary>
        /// Recursive: popup entries call back into this method for their children, and every level
        /// ends with placeholder images for that level only.
        /// </summary>
        private void AddItems(MenuItem parent, IEnumerable menuEntries)
        {
            foreach (MenuEntry entry in menuEntries)
            {
                MenuItem item;
                // An entry whose MergeType is the enum's default value becomes a separator, and
                // none of its other fields are read.
                if (entry.MergeType == default(ShapeKind))
                {
                    item = new SeparatorMenuItem();
                }
                else
                {
                    if (entry.Children.Count == 0)
                    {
                        // The resolver's Remove result decides whether the leaf is shown as an
                        // already checked CheckMenuItem or as a plain MenuItem.
                        if (this.resolver.Remove(entry.Name))
                        {
                            item = new CheckMenuItem(entry.Text);
                            ((CheckMenuItem)item).Checked = true;
                        }
                        else
                        {
                            item = new MenuItem(entry.Text);
                        }

                        // The entry is stored in Tag because OnItemClick and the painters read the
                        // Name and Hint back from it.
                        item.Tag = entry;
                        // Hidden items are still added to the menu, so ApplyPlaceholderImages
                        // counts them as well.
                        item.Visible = this.resolver.Exists(entry.Name);
                        SmartItemClickEventHandler handler;
                        if (this.clickHandler != null)
                        {
                            handler = this.clickHandler;
                        }
                        else
                        {
                            handler = new SmartItemClickEventHandler(this.OnItemClick);
                        }

                        item.Click += handler;
                    }
                    else
                    {
                        item = new PopupMenuItem(entry.Text);
                        this.AddItems(item, entry.Children);
                    }

                    Image image = null;
                    // Only for MaximumAlt entries whose Hint starts with the StringTable.Td()
                    // value is a circle image drawn from the Hint; all other entries load an
                    // embedded image named by Hint.
                    if (entry.MergeType == ShapeKind.MaximumAlt && !string.IsNullOrEmpty(entry.Hint) && entry.Hint.StartsWith(StringTable.Td()))
                    {
                        image = ImageFactory.CreateCircleImage(entry.Hint, 10, 1);
                    }
                    else
                    {
                        image = ImageFactory.LoadEmbeddedImage(this.resourceType, entry.Hint);
                    }

                    // A null image leaves the item's Image unset, which makes it a candidate for
                    // the placeholder step.
                    if (image != null)
                    {
                        item.Image = image;
                    }
                }

                parent.Items.Add(item);
            }

            this.ApplyPlaceholderImages(parent);
            return;
        }

        public void ShowAt(Point location)
        {
            // With no entries nothing is built or shown.
            if (this.entries != null)
            {
                // The root popup item holds the whole tree; opening its drop-down is what shows
                // the entries.
                PopupMenuItem root = new PopupMenuItem();
                this.AddItems(root, this.entries);
                SmartMenuBar menuBar = new SmartMenuBar();
                menuBar.UIStyle = (UIStyle.UIStyle)1;
                menuBar.Items.Add(root);
                menuBar.Dock = DockStyle.None;
                // Shifts the point up and left by the root item's size, the bar's item margins and
                // 3 more pixels; e.g. a 20x20 root with 2-pixel margins moves (500, 300) to (475,
                // 275).
                location.Offset(0 - root.Bounds.Width - menuBar.Items.Margins.Left - 3, 0 - root.Bounds.Height - menuBar.Items.Margins.Top - 3);
                menuBar.Location = location;
                // HasDropDown is tested first, because an entry list that adds no items gives a
                // root with nothing to open.
                if (root.HasDropDown)
                {
                    root.OpenDropDown();
                }
            }
            return;
        }

        public void ShowAtCursor()
        {
            this.ShowAt(Cursor.Position);
        }

        private void OnItemClick(object sender, SmartItemClickEventArgs e)
        {
            // The wait cursor is restored in finally, so an exception from the resolver still
            // resets it.
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor;
            try
            {
                MenuItem item = sender as MenuItem;
                if (item != null)
                {
                    // The cast assumes the sender's Tag is the MenuEntry set in AddItems.
                    this.resolver.Path(((MenuEntry)item.Tag).Name);
                }
            }
            finally
            {
                System.Windows.Forms.Cursor.Current = Cursors.Default;
            }
            return;
        }
    }
    /// <summary>
    /// Measures and paints one SmartItem as optional image, text and optional arrow, for the
    /// TextImage tools below.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public class MenuItemPainter
    {
        private SmartItem item;
        /// <summary>
        /// Adds 14 pixels of arrow space to layout and draws ArrowImage; the plain Tool passes
        /// false, the menu and mixed tools true.
        /// </summary>
        private bool hasArrow;
        /// <summary>
        /// Cache for the hover image taken from the entry's Hint.
        /// </summary>
        protected Image TaggedImage;
        /// <summary>
        /// Cache for the arrow icon, loaded on first use.
        /// </summary>
        protected Image ArrowIcon;

        // Methods
        public MenuItemPainter(SmartItem item, bool hasArrow)
        {
            this.item = item;
            this.hasArrow = hasArrow;
            return;
        }

        protected MenuEntry Entry
        {
            get
            {
                return (MenuEntry)this.item.Tag;
            }
        }

        protected Image ResolveImage
        {
            get
            {
                if (this.TaggedImage == null && this.Entry != null && !string.IsNullOrEmpty(this.Entry.Hint))
                {
                    // The Hint is changed by a string replacement before it is used as an icon
                    // name, so the hover image is looked up under a different name from the item's
                    // own image.
                    string imageName = this.Entry.Hint.Replace(StringTable.RQ(), StringTable.BoG());
                    this.TaggedImage = ImageResources.LoadIcon(imageName);
                    // If no icon exists, the item's own image is cached instead. When both are
                    // null the field stays null and the lookup repeats on the next call.
                    if (this.TaggedImage == null)
                    {
                        this.TaggedImage = this.item.Image;
                    }
                }

                return this.TaggedImage;
            }
        }

        protected Image ArrowImage
        {
            get
            {
                if (this.ArrowIcon == null && this.Entry != null)
                {
                    this.ArrowIcon = ImageResources.LoadIcon(StringTable.Bog());
                }

                return this.ArrowIcon;
            }
        }

        public int ImageWidth
        {
            get
            {
                // Items without an image still reserve 3 pixels, so text never starts at the very
                // left edge.
                int width;
                if (this.item.Image != null)
                {
                    width = this.item.Image.Width;
                }
                else
                {
                    width = 3;
                }

                return width;
            }
        }

        public int ArrowWidth
        {
            get
            {
                // Interaction.IIf returns an object, so the result is converted back to an
                // integer.
                return Conversions.ToInteger(Interaction.IIf(this.hasArrow, 14, 0));
            }
        }

        public Size MeasureSize(Graphics graphics)
        {
            // Width is text width plus image width, arrow width and 4; height is always 36. E.g.
            // 80.4 + 16 + 14 + 4 = 114.4 rounds to 114.
            return new Size((int)Math.Round((graphics.MeasureString(this.item.Text, this.item.Font).Width + (float)this.ImageWidth + (float)this.ArrowWidth + 4f)), 36);
        }

        private Rectangle GetImageBounds(Rectangle bounds)
        {
            // The bounds come from item.Image, or from the hover image when the item has no image
            // of its own.
            Image image = this.item.Image ?? this.ResolveImage;
            // Centres the image vertically from Height alone: a 36-pixel row and a 16-pixel image
            // give (36 - 16) / 2 + 1 = 11.
            return new Rectangle(bounds.X + 2, (int)Math.Round(((bounds.Height - image.Height) / 2d + 1d)), image.Width, image.Height);
        }

        private Rectangle GetTextBounds(Rectangle bounds)
        {
            // Text starts at ImageWidth and loses both image and arrow widths; e.g. 120 wide with
            // a 16-pixel image and arrow gives 120 - 16 - 14 = 90.
            return new Rectangle(this.ImageWidth, bounds.Y + 1, bounds.Width - this.ImageWidth - this.ArrowWidth, bounds.Height);
        }

        private Rectangle GetArrowBounds(Rectangle bounds)
        {
            // The arrow sits 2 pixels in from the right edge, vertically centred plus 1, like the
            // image.
            return new Rectangle(bounds.X + bounds.Width - this.ArrowWidth - 2, (int)Math.Round((bounds.Height - this.ArrowImage.Height) / 2d + 1d), this.ArrowImage.Width, this.ArrowImage.Height);
        }

        private StringFormat CreateTextFormat()
        {
            return new StringFormat
            {
                LineAlignment = StringAlignment.Center,
                Alignment = StringAlignment.Near
            };
        }

        public void Paint(SmartItemPaintEventArgs e)
        {
            this.PaintImage(e);
            this.PaintText(e);
            // The arrow is drawn only for painters built with hasArrow, which keeps drawing in
            // step with ArrowWidth.
            if (this.hasArrow)
            {
                this.PaintArrow(e);
            }

            return;
        }

        private void PaintImage(SmartItemPaintEventArgs e)
        {
            // IIf is an ordinary method, so ResolveImage is evaluated on every paint, hovered or
            // not, and may load and cache the hover image early.
            Image image = (Image)Interaction.IIf(this.item.HasMouseOver, this.ResolveImage, this.item.Image);
            if (image != null)
            {
                Rectangle imageBounds = this.GetImageBounds(e.Bounds);
                e.Graphics.DrawImageUnscaled(image, imageBounds);
            }

            return;
        }

        private void PaintText(SmartItemPaintEventArgs e)
        {
            Rectangle textBounds = this.GetTextBounds(e.Bounds);
            // Hovered items draw dark gray text, the rest black.
            Brush brush = (Brush)Interaction.IIf(this.item.HasMouseOver, Brushes.DarkGray, Brushes.Black);
            e.Graphics.DrawString(this.item.Text, this.item.Font, brush, textBounds, this.CreateTextFormat());
            return;
        }

        private void PaintArrow(SmartItemPaintEventArgs e)
        {
            Rectangle arrowBounds = this.GetArrowBounds(e.Bounds);
            e.Graphics.DrawImageUnscaled(this.ArrowImage, arrowBounds);
            return;
        }

        // Fields
        public const int DefaultItemHeight = 36;
        /// <summary>
        /// Shared font assigned by every tool constructor in this file; 12-point regular.
        /// </summary>
        public static Font ItemFont = new Font(StringTable.TV(), 12f, FontStyle.Regular);
    }
}
namespace Dialogs2
{
    [System.Runtime.InteropServices.ComVisible(true)]
    public class TextImageTool : Tool
    {
        /// <summary>
        /// Built with hasArrow false, so a plain tool reserves no arrow space and draws no arrow.
        /// </summary>
        private MenuItemPainter painter;

        // Methods
        public TextImageTool()
        {
            this.Font = MenuItemPainter.ItemFont;
            this.painter = new MenuItemPainter(this, false);
            return;
        }

        protected MenuEntry Entry
        {
            get
            {
                return (MenuEntry)this.Tag;
            }
        }

        protected override Size CalculateSize(Graphics graphics, Font font, StringFormat format)
        {
            return this.painter.MeasureSize(graphics);
        }

        protected override void PaintForeground(SmartItemPaintEventArgs e)
        {
            this.painter.Paint(e);
            return;
        }
    }
    [System.Runtime.InteropServices.ComVisible(true)]
    public class TextImageMenuTool : MenuTool
    {
        private MenuItemPainter painter;

        // Methods
        public TextImageMenuTool()
        {
            this.Font = MenuItemPainter.ItemFont;
            this.painter = new MenuItemPainter(this, true);
            return;
        }

        protected override Size CalculateSize(Graphics graphics, Font font, StringFormat format)
        {
            return this.painter.MeasureSize(graphics);
        }

        protected override void PaintForeground(SmartItemPaintEventArgs e)
        {
            this.painter.Paint(e);
            return;
        }
    }
    [System.Runtime.InteropServices.ComVisible(true)]
    public class TextImageMixedTool : MixedTool
    {
        private MenuItemPainter painter;

        // Methods
        public TextImageMixedTool()
        {
            this.Font = MenuItemPainter.ItemFont;
            this.painter = new MenuItemPainter(this, true);
            return;
        }

        protected override Size CalculateSize(Graphics graphics, Font font, StringFormat format)
        {
            return this.painter.MeasureSize(graphics);
        }

        protected override void PaintForeground(SmartItemPaintEventArgs e)
        {
            this.painter.Paint(e);
            return;
        }

        /// <summary>
        /// Points up to ArrowWidth + 8 pixels from the right return section 1, the rest section 2;
        /// with Width 120 the split is at x = 98.
        /// </summary>
        public override SmartItemSection HitTest(Point point)
        {
            int x = point.X;
            Rectangle bounds = this.Bounds;
            SmartItemSection section;
            if (x <= bounds.Width - this.painter.ArrowWidth - 8)
            {
                section = (SmartItemSection)1;
            }
            else
            {
                section = (SmartItemSection)2;
            }

            return section;
        }
    }
}
namespace Dialogs2
{
    /// <summary>
    /// Draws a button as a stretched state image with white text, an optional glyph at the left and
    /// an optional drop arrow with a two-line divider.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public class ImageButtonPainter
    {
        private Font glyphFont;
        private SmartItem item;
        /// <summary>
        /// Adds 14 pixels for the arrow and makes Paint draw the arrow and divider.
        /// </summary>
        private bool hasDropDown;
        /// <summary>
        /// Controls the left glyph and moves text from x = 16 to x = 22.
        /// </summary>
        private bool showGlyph;
        /// <summary>
        /// The state images below are each loaded once on first use. A null load result is not
        /// cached, so the load is tried again on the next call.
        /// </summary>
        protected Image DropArrowCache;
        protected Image NormalCache;
        protected Image HoverCache;
        protected Image DisabledCache;
        protected Image PressedCache;

        // Methods
        public ImageButtonPainter(SmartItem item, bool hasDropDown, bool showGlyph = true)
        {
            this.glyphFont = new Font(StringTable.TV(), 11f, FontStyle.Bold);
            this.item = item;
            this.hasDropDown = hasDropDown;
            this.showGlyph = showGlyph;
            return;
        }

        protected MenuEntry Entry
        {
            get
            {
                return (MenuEntry)this.item.Tag;
            }
        }

        public int ArrowWidth
        {
            get
            {
                return Conversions.ToInteger(Interaction.IIf(this.hasDropDown, 14, 0));
            }
        }

        public Image DropArrowImage
        {
            get
            {
                if (this.DropArrowCache == null)
                {
                    this.DropArrowCache = ImageResources.LoadIcon(StringTable.BoH());
                }

                return this.DropArrowCache;
            }
        }

        public Image NormalImage
        {
            get
            {
                if (this.NormalCache == null)
                {
                    this.NormalCache = ImageResources.LoadIcon(StringTable.Boh());
                }

                return this.NormalCache;
            }
        }

        public Image HoverImage
        {
            get
            {
                if (this.HoverCache == null)
                {
                    this.HoverCache = ImageResources.LoadIcon(StringTable.BoI());
                }

                return this.HoverCache;
            }
        }

        public Image DisabledImage
        {
            get
            {
                if (this.DisabledCache == null)
                {
                    this.DisabledCache = ImageResources.LoadIcon(StringTable.Boi());
                }

                return this.DisabledCache;
            }
        }

        public Image PressedImage
        {
            get
            {
                if (this.PressedCache == null)
                {
                    this.PressedCache = ImageResources.LoadIcon(StringTable.BoJ());
                }

                return this.PressedCache;
            }
        }

        public Size MeasureSize(Graphics graphics)
        {
            // Width is text width plus 38 plus ArrowWidth; height is fixed at 36. E.g. text 60.6
            // wide with a drop-down gives 60.6 + 38 + 14 = 112.6, rounded to 113.
            return new Size((int)Math.Round((graphics.MeasureString(this.item.Text, this.item.Font).Width + 38f + (float)this.ArrowWidth)), 36);
        }

        private Rectangle GetTextBounds(Rectangle bounds)
        {
            if (this.showGlyph)
            {
                return new Rectangle(22, bounds.Y + 1, bounds.Width - 22, bounds.Height);
            }

            // Without a glyph, text starts at 16 and keeps the full bounds width.
            return new Rectangle(16, bounds.Y + 1, bounds.Width, bounds.Height);
        }

        private Rectangle GetImageBounds(Rectangle bounds)
        {
            // The button image is stretched to this rectangle: 3 pixels down and 7 pixels narrower
            // than the item.
            return new Rectangle(bounds.X, bounds.Y + 3, bounds.Width - 7, bounds.Height);
        }

        private Rectangle GetArrowBounds(Rectangle bounds)
        {
            // The arrow is 8 pixels in from the right edge, centred vertically plus 3, matching
            // the image's downward offset.
            return new Rectangle(bounds.X + bounds.Width - this.ArrowWidth - 8, (int)Math.Round((bounds.Height - this.DropArrowImage.Height) / 2d + 3d), this.DropArrowImage.Width, this.DropArrowImage.Height);
        }

        private StringFormat CreateTextFormat()
        {
            return new StringFormat
            {
                LineAlignment = StringAlignment.Center,
                Alignment = StringAlignment.Near
            };
        }

        public void Paint(SmartItemPaintEventArgs e, Image image)
        {
            // Order matters: the background image goes first so text, glyph and arrow are drawn
            // over it.
            this.DrawButtonImage(e, image);
            this.PaintText(e);
            if (this.showGlyph)
            {
                this.PaintGlyph(e);
            }

            if (this.hasDropDown)
            {
                this.PaintDropArrow(e);
            }

            return;
        }

        private void DrawButtonImage(SmartItemPaintEventArgs e, Image image)
        {
            e.Graphics.DrawImage(image, this.GetImageBounds(e.Bounds));
            return;
        }

        private void PaintText(SmartItemPaintEventArgs e)
        {
            Rectangle textBounds = this.GetTextBounds(e.Bounds);
            e.Graphics.DrawString(this.item.Text, this.item.Font, Brushes.White, textBounds, this.CreateTextFormat());
            return;
        }

        private void PaintGlyph(SmartItemPaintEventArgs e)
        {
            StringFormat format = new StringFormat();
            format.LineAlignment = StringAlignment.Center;
            format.Alignment = StringAlignment.Center;
            // The glyph is centred in a fixed 26-pixel column at the item's left edge, under the
            // text that starts at 22.
            Rectangle glyphBounds = new Rectangle(e.Bounds.X, e.Bounds.Y, 26, e.Bounds.Height);
            e.Graphics.DrawString(StringTable.Cv(), this.glyphFont, Brushes.White, glyphBounds, format);
            return;
        }

        private void PaintDropArrow(SmartItemPaintEventArgs e)
        {
            Rectangle arrowBounds = this.GetArrowBounds(e.Bounds);
            e.Graphics.DrawImageUnscaled(this.DropArrowImage, arrowBounds);
            Rectangle imageBounds = this.GetImageBounds(e.Bounds);
            Pen darkPen = new Pen(Color.FromArgb(205, 79, 83));
            // Two 1-pixel vertical lines, dark then light, 7 and 6 pixels left of the arrow form
            // the divider between button and arrow parts.
            e.Graphics.DrawLine(darkPen, arrowBounds.X - 7, imageBounds.Y + 1, arrowBounds.X - 7, imageBounds.Y + imageBounds.Height - 5);
            Pen lightPen = new Pen(Color.FromArgb(232, 113, 117));
            e.Graphics.DrawLine(lightPen, arrowBounds.X - 6, imageBounds.Y + 1, arrowBounds.X - 6, imageBounds.Y + imageBounds.Height - 5);
            return;
        }

        // Constants
        private const int TextLeft = 22;
        private const int ImageTop = 3;
        private const int ExtraWidth = 38;
    }
    /// <summary>
    /// Button tool with no drop-down; whether the glyph appears is decided by the constructor
    /// argument.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public class ImageButtonTool : Tool
    {
        private ImageButtonPainter painter;

        // Methods
        public ImageButtonPainter Painter
        {
            get
            {
                return this.painter;
            }
            set
            {
                this.painter = value;
            }
        }

        public ImageButtonTool(bool showGlyph)
        {
            this.Font = MenuItemPainter.ItemFont;
            this.Painter = new ImageButtonPainter(this, false, showGlyph);
        }

        protected override Size CalculateSize(Graphics graphics, Font font, StringFormat format)
        {
            return this.Painter.MeasureSize(graphics);
        }

        protected override void PaintForeground(SmartItemPaintEventArgs e)
        {
            // Normal is the default, hover replaces it, and pressed is checked last so it wins
            // when the mouse is both over and down.
            Image image = this.Painter.NormalImage;
            if (this.HasMouseOver)
            {
                image = this.Painter.HoverImage;
            }

            if (this.HasMouseDown)
            {
                image = this.Painter.PressedImage;
            }

            this.PaintImage(e, image);
        }

        protected void PaintImage(SmartItemPaintEventArgs e, Image image)
        {
            this.Painter.Paint(e, image);
        }
    }
    /// <summary>
    /// Menu button with drop arrow and glyph, drawn the same way as ImageButtonTool.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public class ImageButtonMenuTool : MenuTool
    {
        private ImageButtonPainter painter;

        // Methods
        public ImageButtonPainter Painter
        {
            get
            {
                return this.painter;
            }
            set
            {
                this.painter = value;
            }
        }

        public ImageButtonMenuTool()
        {
            this.Font = MenuItemPainter.ItemFont;
            this.Painter = new ImageButtonPainter(this, true, true);
        }

        protected override Size CalculateSize(Graphics graphics, Font font, StringFormat format)
        {
            return this.Painter.MeasureSize(graphics);
        }

        protected override void PaintForeground(SmartItemPaintEventArgs e)
        {
            Image image = this.Painter.NormalImage;
            if (this.HasMouseOver)
            {
                image = this.Painter.HoverImage;
            }

            if (this.HasMouseDown)
            {
                image = this.Painter.PressedImage;
            }

            this.PaintImage(e, image);
        }

        protected void PaintImage(SmartItemPaintEventArgs e, Image image)
        {
            this.Painter.Paint(e, image);
        }
    }
    /// <summary>
    /// Split button: drop arrow and glyph, plus a HitTest that separates the button and arrow
    /// parts.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public class ImageButtonMixedTool : MixedTool
    {
        private ImageButtonPainter painter;

        // Methods
        public ImageButtonPainter Painter
        {
            get
            {
                return this.painter;
            }
            set
            {
                this.painter = value;
            }
        }

        public ImageButtonMixedTool()
        {
            this.Font = MenuItemPainter.ItemFont;
            this.Painter = new ImageButtonPainter(this, true, true);
        }

        protected override Size CalculateSize(Graphics graphics, Font font, StringFormat format)
        {
            return this.Painter.MeasureSize(graphics);
        }

        protected override void PaintForeground(SmartItemPaintEventArgs e)
        {
            Image image = this.Painter.NormalImage;
            if (this.HasMouseOver)
            {
                image = this.Painter.HoverImage;
            }

            if (this.HasMouseDown)
            {
                image = this.Painter.PressedImage;
            }

            this.PaintImage(e, image);
        }

        protected void PaintImage(SmartItemPaintEventArgs e, Image image)
        {
            this.Painter.Paint(e, image);
        }

        public override SmartItemSection HitTest(Point point)
        {
            int x = point.X;
            Rectangle bounds = this.Bounds;
            SmartItemSection section;
            // The split is 15 pixels left of the arrow area, wider than TextImageMixedTool's 8;
            // e.g. Width 130 gives section 1 up to x = 101.
            if (x <= bounds.Width - this.Painter.ArrowWidth - 15)
            {
                section = (SmartItemSection)1;
            }
            else
            {
                section = (SmartItemSection)2;
            }

            return section;
        }
    }
}
