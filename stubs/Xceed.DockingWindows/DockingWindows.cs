// Stand-in for Xceed.DockingWindows (Xceed Docking Windows for WinForms, commercial): a layout manager
// that docks tool windows at the left of a host control beside its client control, and folds a
// window to a narrow strip when it is set to hide itself.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace Xceed.DockingWindows
{
    /// <summary>
    /// How a tool window shows. The callers name the docked state also Open and the folded
    /// state also Contracted; both names stand for the same value.
    /// </summary>
    public enum ToolWindowState
    {
        Docked,
        AutoHide,
        Floating,
        Hidden,
        Open = Docked,
        Contracted = AutoHide
    }

    /// <summary>Look of the tool windows' captions.</summary>
    public class CaptionAppearance
    {
        public int Height { get; set; } = 18;
        public Color BackColor { get; set; } = SystemColors.ActiveCaption;
        public Color BorderColor { get; set; } = SystemColors.ActiveBorder;
        public Color ForeColor { get; set; } = SystemColors.ActiveCaptionText;
        public Color InactiveBackColor { get; set; } = SystemColors.InactiveCaption;
        public Color InactiveBorderColor { get; set; } = SystemColors.InactiveBorder;
        public Color InactiveForeColor { get; set; } = SystemColors.InactiveCaptionText;
    }

    /// <summary>Look of the strip a hidden tool window folds into.</summary>
    public class AutoHideFrameAppearance
    {
        public int AnimationDuration { get; set; } = 200;
        public Color BackColor { get; set; } = SystemColors.Control;
        public Color TabBackColor { get; set; } = SystemColors.Window;
        /// <summary>Width of the folded strip.</summary>
        public int LeftRightWidth { get; set; } = 24;
    }

    /// <summary>The tool windows of a layout manager.</summary>
    public class ToolWindowCollection : List<ToolWindow>
    {
        private readonly DockLayoutManager manager;

        internal ToolWindowCollection(DockLayoutManager manager) { this.manager = manager; }

        public new void Add(ToolWindow window)
        {
            base.Add(window);
            window.Manager = manager;
            manager.Arrange();
        }
    }

    /// <summary>
    /// Puts the tool windows at the left of the host and lets the client control fill the rest.
    /// </summary>
    public class DockLayoutManager : IDisposable
    {
        /// <summary>Takes the tool windows out of the host.</summary>
        public void Dispose()
        {
            foreach (ToolWindow window in ToolWindows) window.Parent?.Controls.Remove(window);
        }

        private int suspended;

        public DockLayoutManager(Control hostControl, Control clientControl)
        {
            HostControl = hostControl;
            ClientHost = clientControl;
            ToolWindows = new ToolWindowCollection(this);
            if (clientControl != null && clientControl.Parent != hostControl) hostControl?.Controls.Add(clientControl);
            if (clientControl != null) clientControl.Dock = DockStyle.Fill;
        }

        public Control HostControl { get; }

        /// <summary>The control the tool windows leave room for.</summary>
        public Control ClientHost { get; }

        public ToolWindowCollection ToolWindows { get; }

        public bool AllowHide { get; set; } = true;
        public bool AllowFloating { get; set; } = true;
        public bool AllowDocking { get; set; } = true;
        public CaptionAppearance CaptionAppearance { get; } = new CaptionAppearance();
        public AutoHideFrameAppearance AutoHideFrameAppearance { get; } = new AutoHideFrameAppearance();

        public void SuspendLayout()
        {
            suspended++;
            HostControl?.SuspendLayout();
        }

        public void ResumeLayout()
        {
            if (suspended > 0) suspended--;
            HostControl?.ResumeLayout(true);
            Arrange();
        }

        internal void Arrange()
        {
            if (suspended > 0 || HostControl == null) return;
            foreach (ToolWindow window in ToolWindows)
            {
                if (window.Parent != HostControl) HostControl.Controls.Add(window);
                window.Dock = DockStyle.Left;
                window.ApplyState();
            }
            ClientHost?.BringToFront();
        }
    }

    /// <summary>
    /// A window docked at the side of its host. Docked it shows at its full width; hidden
    /// (AutoHide) it folds to a strip that opens while the mouse is over it.
    /// </summary>
    public class ToolWindow : UserControl
    {
        private ToolWindowState state = ToolWindowState.Docked;
        private int dockedWidth = 200;
        private bool peeking;

        public ToolWindow() { }

        public ToolWindow(string key)
        {
            Key = key;
        }

        public string Key { get; set; }

        public Color BorderColor { get; set; } = SystemColors.ControlDark;

        internal DockLayoutManager Manager;

        public DockLayoutManager DockLayoutManager => Manager;

        public ToolWindowState State
        {
            get => state;
            set
            {
                if (state == ToolWindowState.Docked && !peeking && Width > StripWidth) dockedWidth = Width;
                state = value;
                peeking = false;
                ApplyState();
                StateChanged?.Invoke(this, EventArgs.Empty);
            }
        }

        public event EventHandler StateChanged;

        private int StripWidth => Manager?.AutoHideFrameAppearance.LeftRightWidth ?? 24;

        internal void ApplyState()
        {
            Visible = state != ToolWindowState.Hidden;
            Width = state == ToolWindowState.AutoHide && !peeking ? StripWidth : dockedWidth;
            Invalidate();
        }

        protected override void OnMouseEnter(EventArgs e)
        {
            base.OnMouseEnter(e);
            if (state != ToolWindowState.AutoHide || peeking) return;
            peeking = true;
            ApplyState();
        }

        protected override void OnMouseLeave(EventArgs e)
        {
            base.OnMouseLeave(e);
            if (!peeking || ClientRectangle.Contains(PointToClient(Cursor.Position))) return;
            peeking = false;
            ApplyState();
        }

        protected override void OnResize(EventArgs e)
        {
            base.OnResize(e);
            if (state == ToolWindowState.Docked && Width > StripWidth) dockedWidth = Width;
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            using (var pen = new Pen(BorderColor))
                e.Graphics.DrawLine(pen, Width - 1, 0, Width - 1, Height - 1);
            if (state == ToolWindowState.AutoHide && !peeking && !string.IsNullOrEmpty(Text))
                using (var format = new StringFormat(StringFormatFlags.DirectionVertical))
                using (var brush = new SolidBrush(ForeColor))
                    e.Graphics.DrawString(Text, Font, brush, new RectangleF(2, 4, Width - 4, Height - 8), format);
        }
    }
}
