/*
 * Implements a modal search dialog built on Windows Forms. The user types into a placeholder text
 * tool hosted in a toolbar, and text or selection changes are turned into string commands sent
 * through Children.Path to the lookup dialog. Grid selection rebuilds an owner-drawn preview list
 * from the single filtered row. Picking a source in the filter list reconfigures the analytics
 * checkbox, which drives presenter and config state. The status indicator is redrawn through
 * Invoke, and indicatorState keeps it from repainting needlessly. The constructor creates the
 * controls and presenter, but the lookup dialog only exists once Load runs, so nothing may call
 * Children before then.
 */
namespace App.Search
{
    using AmaCore;
    using App.Adapters;
    using App.Data4;
    using App.Grid;
    using App.Processing;
    using App.Resources;
    using CreditorRegistry;
    using DataSync;
    using Dialogs2;
    using log4net;
    using Microsoft.VisualBasic;
    using Microsoft.VisualBasic.CompilerServices;
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Data;
    using System.Diagnostics;
    using System.Drawing;
    using System.Drawing.Drawing2D;
    using System.Linq;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using System.Windows.Forms;
    using Xceed.SmartUI.Controls.ToolBar;

    [ComVisible(true)]
    public class SearchForm : BaseDialog, INodeContainer
    {
        /// <summary>
        /// Set false in the constructor and true at the start of FormClosing; exposed through
        /// IsLoading.
        /// </summary>
        private bool isLoading;
        /// <summary>
        /// Created before InitializeComponent but added to ContentToolbar only afterwards, because
        /// the toolbar does not exist until then; its VirtualTextBox is the actual text input.
        /// </summary>
        private PlaceholderTextTool searchBox;
        /// <summary>
        /// Each control field like this one is reached through a property of the named name; that
        /// property's setter moves the event handlers from the old control to the new one, so
        /// assigning in InitializeComponent is what wires the events.
        /// </summary>
        [AccessedThroughProperty("IndicatorPicture")]
        private PictureBox pictureBoxIndicator;
        [AccessedThroughProperty("SearchPanel")]
        private Panel basementPanelSearch;
        [AccessedThroughProperty("CreateLink")]
        private LinkLabel lnkCreate;
        [AccessedThroughProperty("SearchIcon")]
        private PictureBox pictureBoxSearchIcon;
        [AccessedThroughProperty("CarrierPanel")]
        private Panel carrierPanelSearch;
        [AccessedThroughProperty("ContentToolbar")]
        private SmartToolBar ContentViewToolbar;
        [AccessedThroughProperty("PreviewList")]
        private ListBox listBoxPreview;
        [AccessedThroughProperty("HelpLabel")]
        private Label labelHelp;
        /// <summary>
        /// Placeholder text and colour shown in the empty search box; applied in
        /// InitializeSearchBox.
        /// </summary>
        private string strHelpText;
        private Color objHelpTextColor;
        [AccessedThroughProperty("AnalyticsCheckBox")]
        private CheckBox checkBoxAnalyticsEnable;
        [AccessedThroughProperty("FilterTitleLabel")]
        private Label labelTitleFilter;
        [AccessedThroughProperty("FilterList")]
        private ListBox listBoxFilters;
        [AccessedThroughProperty("FiltersLink")]
        private LinkLabel linkLabelFilters;
        [AccessedThroughProperty("LeftParenLabel")]
        private Label labelLeftParenthesisIndicator;
        [AccessedThroughProperty("RightParenLabel")]
        private Label labelRightParenthesisIndicator;
        private ILog log;
        [AccessedThroughProperty("FilterLabelsPanel")]
        private Panel pnlLabelFilters;
        private ToolTip ToolTip1;
        [AccessedThroughProperty("SupportPanel")]
        private Panel panelActivateSupport;
        [AccessedThroughProperty("TitleLabel")]
        private Label Label1;
        [AccessedThroughProperty("DordadorLink")]
        private LinkLabel linkSite;
        [AccessedThroughProperty("ProfileLink")]
        private LinkLabel linkProfile;
        [AccessedThroughProperty("OrderLabel")]
        private Label lblOrder;
        [AccessedThroughProperty("ContactLabel")]
        private Label Label3;
        [AccessedThroughProperty("SupportLink")]
        private LinkLabel linkSupport;
        [AccessedThroughProperty("VersionLabel")]
        private Label Label4;
        /// <summary>
        /// Built by CreateTriangleImage during Load and drawn by DrawFilterPanelBackground, so it
        /// must be created before the first background draw.
        /// </summary>
        private Bitmap TriangleImage;
        private IContainer components;
        [AccessedThroughProperty("OkButton")]
        private Button btnOk;
        [AccessedThroughProperty("FooterPanel")]
        private Panel pnl;
        internal ColumnViewerSetup resultGrid;
        [AccessedThroughProperty("MainSplitter")]
        private SplitContainer splitContainer;
        /// <summary>
        /// Created in SearchForm_Load rather than the constructor; Children and CurrentSession both
        /// return it, so calls through them before Load would find it null.
        /// </summary>
        private ContactLookupDialog lookupDialog;
        /// <summary>
        /// Created in the constructor after InitializeComponent and exposed as CurrentPresenter,
        /// Node and State.
        /// </summary>
        private GridRowSelector presenter;
        /// <summary>
        /// True until the first toolbar paint in which the search box is not already selected;
        /// ContentToolbar_Paint then selects it once and clears the flag.
        /// </summary>
        private bool isSearchActivationPending;
        /// <summary>
        /// Text of the last search issued from SearchText_TextChanged; a new search is issued only
        /// when the current text differs from it after space normalisation.
        /// </summary>
        private string strExpressSeachText;
        /// <summary>
        /// Records which image the indicator currently shows, so the draw methods skip redundant
        /// repaints and IndicatorPicture_MouseHover picks the matching tooltip.
        /// </summary>
        private SearchState indicatorState;
        /// <summary>
        /// Set by PreviewList_MeasureItem when the list holds exactly one item, and consumed by
        /// PreviewList_DrawItem, which grows the list by one pixel and clears it.
        /// </summary>
        private bool isExpressSearchRowsClear;
        /// <summary>
        /// Set in FormClosing; the indicator draw methods check it and draw nothing once the form
        /// is closing.
        /// </summary>
        private bool isClosing;

        public bool IsLoading
        {
            get
            {
                return this.isLoading;
            }
            set
            {
                this.isLoading = value;
            }
        }

        /// <summary>
        /// This setter shows the pattern shared by the handler-bearing properties below: unhook the
        /// handler from the previous control if any, store the new one, hook the handler to it if
        /// it is not null. Assigning null therefore just detaches.
        /// </summary>
        internal virtual PictureBox IndicatorPicture
        {
            get
            {
                return this.pictureBoxIndicator;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                EventHandler handler = new EventHandler(this.IndicatorPicture_MouseHover);
                PictureBox box = this.pictureBoxIndicator;
                if (box != null)
                {
                    box.MouseHover -= handler;
                }
                this.pictureBoxIndicator = value;
                box = this.pictureBoxIndicator;
                if (box != null)
                {
                    box.MouseHover += handler;
                }
            }
        }

        internal virtual Panel SearchPanel
        {
            get
            {
                return this.basementPanelSearch;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                EventHandler handler = new EventHandler(this.SearchPanel_Click);
                Panel panel = this.basementPanelSearch;
                if (panel != null)
                {
                    panel.Click -= handler;
                }
                this.basementPanelSearch = value;
                panel = this.basementPanelSearch;
                if (panel != null)
                {
                    panel.Click += handler;
                }
            }
        }

        internal virtual LinkLabel CreateLink
        {
            get
            {
                return this.lnkCreate;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                EventHandler handler = new EventHandler(this.CreateLink_Click);
                LinkLabel label = this.lnkCreate;
                if (label != null)
                {
                    label.Click -= handler;
                }
                this.lnkCreate = value;
                label = this.lnkCreate;
                if (label != null)
                {
                    label.Click += handler;
                }
            }
        }

        internal virtual PictureBox SearchIcon
        {
            get
            {
                return this.pictureBoxSearchIcon;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                MouseEventHandler handler = new MouseEventHandler(this.SearchIcon_MouseDown);
                MouseEventHandler handler2 = new MouseEventHandler(this.SearchIcon_MouseUp);
                PictureBox box = this.pictureBoxSearchIcon;
                if (box != null)
                {
                    box.MouseDown -= handler;
                    box.MouseUp -= handler2;
                }
                this.pictureBoxSearchIcon = value;
                box = this.pictureBoxSearchIcon;
                if (box != null)
                {
                    box.MouseDown += handler;
                    box.MouseUp += handler2;
                }
            }
        }

        /// <summary>
        /// Unlike most control properties here, this one attaches no handlers; it only stores the
        /// panel.
        /// </summary>
        internal virtual Panel CarrierPanel
        {
            get
            {
                return this.carrierPanelSearch;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                this.carrierPanelSearch = value;
            }
        }

        internal virtual SmartToolBar ContentToolbar
        {
            get
            {
                return this.ContentViewToolbar;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                EventHandler handler = new EventHandler(this.ContentToolbar_Resize);
                PaintEventHandler handler2 = new PaintEventHandler(this.ContentToolbar_Paint);
                SmartToolBar bar = this.ContentViewToolbar;
                if (bar != null)
                {
                    bar.Resize -= handler;
                    bar.Paint -= handler2;
                }
                this.ContentViewToolbar = value;
                bar = this.ContentViewToolbar;
                if (bar != null)
                {
                    bar.Resize += handler;
                    bar.Paint += handler2;
                }
            }
        }

        internal virtual ListBox PreviewList
        {
            get
            {
                return this.listBoxPreview;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                DrawItemEventHandler handler = new DrawItemEventHandler(this.PreviewList_DrawItem);
                MeasureItemEventHandler handler2 = new MeasureItemEventHandler(this.PreviewList_MeasureItem);
                EventHandler handler3 = new EventHandler(this.PreviewList_Click);
                ListBox box = this.listBoxPreview;
                if (box != null)
                {
                    box.DrawItem -= handler;
                    box.MeasureItem -= handler2;
                    box.Click -= handler3;
                }
                this.listBoxPreview = value;
                box = this.listBoxPreview;
                if (box != null)
                {
                    box.DrawItem += handler;
                    box.MeasureItem += handler2;
                    box.Click += handler3;
                }
            }
        }

        internal virtual Label HelpLabel
        {
            get
            {
                return this.labelHelp;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                EventHandler handler = new EventHandler(this.HelpLabel_Click);
                Label label = this.labelHelp;
                if (label != null)
                {
                    label.Click -= handler;
                }
                this.labelHelp = value;
                label = this.labelHelp;
                if (label != null)
                {
                    label.Click += handler;
                }
            }
        }

        internal virtual CheckBox AnalyticsCheckBox
        {
            get
            {
                return this.checkBoxAnalyticsEnable;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                EventHandler handler = new EventHandler(this.AnalyticsCheckBox_CheckedChanged);
                EventHandler handler2 = new EventHandler(this.AnalyticsCheckBox_EnabledChanged);
                CheckBox box = this.checkBoxAnalyticsEnable;
                if (box != null)
                {
                    box.CheckedChanged -= handler;
                    box.EnabledChanged -= handler2;
                }
                this.checkBoxAnalyticsEnable = value;
                box = this.checkBoxAnalyticsEnable;
                if (box != null)
                {
                    box.CheckedChanged += handler;
                    box.EnabledChanged += handler2;
                }
            }
        }

        internal virtual Label FilterTitleLabel
        {
            get
            {
                return this.labelTitleFilter;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                this.labelTitleFilter = value;
            }
        }

        internal virtual ListBox FilterList
        {
            get
            {
                return this.listBoxFilters;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                EventHandler handler = new EventHandler(this.FilterList_SelectedIndexChanged);
                EventHandler handler2 = new EventHandler(this.FilterList_Click);
                ListBox box = this.listBoxFilters;
                if (box != null)
                {
                    box.SelectedIndexChanged -= handler;
                    box.Click -= handler2;
                }
                this.listBoxFilters = value;
                box = this.listBoxFilters;
                if (box != null)
                {
                    box.SelectedIndexChanged += handler;
                    box.Click += handler2;
                }
            }
        }

        internal virtual LinkLabel FiltersLink
        {
            get
            {
                return this.linkLabelFilters;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                LinkLabelLinkClickedEventHandler handler = new LinkLabelLinkClickedEventHandler(this.FiltersLink_LinkClicked);
                LinkLabel label = this.linkLabelFilters;
                if (label != null)
                {
                    label.LinkClicked -= handler;
                }
                this.linkLabelFilters = value;
                label = this.linkLabelFilters;
                if (label != null)
                {
                    label.LinkClicked += handler;
                }
            }
        }

        internal virtual Label LeftParenLabel
        {
            get
            {
                return this.labelLeftParenthesisIndicator;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                this.labelLeftParenthesisIndicator = value;
            }
        }

        internal virtual Label RightParenLabel
        {
            get
            {
                return this.labelRightParenthesisIndicator;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                this.labelRightParenthesisIndicator = value;
            }
        }

        internal virtual Panel FilterLabelsPanel
        {
            get
            {
                return this.pnlLabelFilters;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                MouseEventHandler handler = new MouseEventHandler(this.FilterLabelsPanel_MouseClick);
                Panel panel = this.pnlLabelFilters;
                if (panel != null)
                {
                    panel.MouseClick -= handler;
                }
                this.pnlLabelFilters = value;
                panel = this.pnlLabelFilters;
                if (panel != null)
                {
                    panel.MouseClick += handler;
                }
            }
        }

        internal virtual Panel SupportPanel
        {
            get
            {
                return this.panelActivateSupport;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                this.panelActivateSupport = value;
            }
        }

        internal virtual Label TitleLabel
        {
            get
            {
                return this.Label1;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                this.Label1 = value;
            }
        }

        internal virtual LinkLabel DordadorLink
        {
            get
            {
                return this.linkSite;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                LinkLabelLinkClickedEventHandler handler = new LinkLabelLinkClickedEventHandler(this.SiteLink_LinkClicked);
                LinkLabel label = this.linkSite;
                if (label != null)
                {
                    label.LinkClicked -= handler;
                }
                this.linkSite = value;
                label = this.linkSite;
                if (label != null)
                {
                    label.LinkClicked += handler;
                }
            }
        }

        internal virtual LinkLabel ProfileLink
        {
            get
            {
                return this.linkProfile;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                LinkLabelLinkClickedEventHandler handler = new LinkLabelLinkClickedEventHandler(this.ProfileLink_LinkClicked);
                LinkLabel label = this.linkProfile;
                if (label != null)
                {
                    label.LinkClicked -= handler;
                }
                this.linkProfile = value;
                label = this.linkProfile;
                if (label != null)
                {
                    label.LinkClicked += handler;
                }
            }
        }

        internal virtual Label OrderLabel
        {
            get
            {
                return this.lblOrder;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                this.lblOrder = value;
            }
        }

        internal virtual Label ContactLabel
        {
            get
            {
                return this.Label3;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                this.Label3 = value;
            }
        }

        internal virtual LinkLabel SupportLink
        {
            get
            {
                return this.linkSupport;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                LinkLabelLinkClickedEventHandler handler = new LinkLabelLinkClickedEventHandler(this.SupportLink_LinkClicked);
                LinkLabel label = this.linkSupport;
                if (label != null)
                {
                    label.LinkClicked -= handler;
                }
                this.linkSupport = value;
                label = this.linkSupport;
                if (label != null)
                {
                    label.LinkClicked += handler;
                }
            }
        }

        internal virtual Label VersionLabel
        {
            get
            {
                return this.Label4;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                this.Label4 = value;
            }
        }

        /// <summary>
        /// Attaches the form-level events, sets the default field values, builds the controls,
        /// creates the presenter from spec, and then shows or hides parts of the layout depending
        /// on spec.Mode.
        /// </summary>
        public SearchForm(ColumnSpec spec)
        {
            this.Load += new EventHandler(this.SearchForm_Load);
            base.KeyDown += new KeyEventHandler(this.SearchForm_KeyDown);
            base.Resize += new EventHandler(this.SearchForm_Resize);
            base.FormClosing += new FormClosingEventHandler(this.SearchForm_FormClosing);
            this.IsLoading = false;
            this.strHelpText = StringTable.ClearSearchHint();
            this.objHelpTextColor = Color.Gray;
            this.log = LogManager.GetLogger(typeof(SearchForm));
            this.ToolTip1 = new ToolTip();
            this.TriangleImage = null;
            this.isSearchActivationPending = true;
            this.strExpressSeachText = string.Empty;
            this.indicatorState = SearchState.Unknown;
            this.isClosing = false;
            // The control licensers are configured before InitializeComponent builds the toolbar
            // and grid that depend on them.
            Xceed.Grid.Licenser.LicenseKey = StringTable.GridLicenseKey();
            Xceed.SmartUI.Licenser.LicenseKey = StringTable.SmartUiLicenseKey();
            this.searchBox = new PlaceholderTextTool();
            this.InitializeComponent();
            // The presenter receives this form and is created only after the controls exist.
            this.presenter = new GridRowSelector(this, spec);
            this.ContentToolbar.Items.Add(this.searchBox);
            // In the Deleted mode the help label shows the create hint, the OK button carries the
            // create caption and the create link is hidden. OkButton_Click later compares the
            // button text with that caption to decide whether to create.
            if (spec.Mode == RecordState.Deleted)
            {
                PlaceholderHelper.SetCreateHint(this.HelpLabel);
                this.HelpLabel.Visible = true;
                this.OkButton.Text = StringTable.CreateButtonText();
                this.CreateLink.Visible = false;
            }
            else
            {
                this.HelpLabel.Visible = false;
            }
            // The support panel is shown only when the static KeepSourceFlags is false and the
            // mode is Deleted; the designer leaves it hidden otherwise.
            if (!ColumnSpec.KeepSourceFlags && (spec.Mode == RecordState.Deleted))
            {
                this.SupportPanel.Visible = true;
            }
            // The filter link panel and its title are hidden in the Deleted mode and shown in
            // every other mode.
            this.FilterLabelsPanel.Visible = !(spec.Mode == RecordState.Deleted);
            this.FilterTitleLabel.Visible = !(spec.Mode == RecordState.Deleted);
            // A source given in spec becomes the presenter's current item; without one the
            // presenter keeps whatever it already had.
            if (spec.Source != null)
            {
                this.CurrentPresenter.CurrentItem = spec.Source;
            }
            // Tooltips on the indicator appear after a 500 ms hover.
            this.ToolTip1.InitialDelay = 500;
        }

        /// <summary>
        /// Returns true whenever the presenter's primary view is Deleted. Otherwise it needs both
        /// the ShowWelcomeScreen config flag and IsFastSearchEnabled on the current item; for
        /// example, config true with fast search off gives false.
        /// </summary>
        public bool ComputeAnalyticsChecked()
        {
            bool flag;
            if (this.CurrentPresenter.PrimaryView() == RecordState.Deleted)
            {
                flag = true;
            }
            else
            {
                flag = AppConfig.Default.ShowWelcomeScreen && this.CurrentPresenter.CurrentItem.Options.IsFastSearchEnabled;
            }
            return flag;
        }

        /// <summary>
        /// The width arithmetic reduces to DropButton width plus SearchIcon.X, because the
        /// searchBox.Width terms cancel; with the icon at its designer X of 605 and a 20-pixel drop
        /// button, the total is 625. The checked context turns an overflow into OverflowException.
        /// </summary>
        private void InitializeSearchBox()
        {
            this.searchBox.SetTotalWidth(checked(this.searchBox.Width + this.searchBox.DropButton.Bounds.Width + (this.SearchIcon.Location.X - this.searchBox.Width)));
            // Only a vertical scrollbar is shown, and the grid's fixed header rows are removed.
            this.resultGrid.Grid.ScrollBars = Xceed.Grid.GridScrollBars.Vertical;
            this.resultGrid.Grid.FixedHeaderRows.Clear();
            this.PreviewList.AutoSize = true;
            // The create link is visible only when the presenter reports the item as enabled and
            // the current item is not SourceCatalog.Source06. SearchForm_Load later overwrites
            // this with Source2.IsVisible.
            this.CreateLink.Visible = this.CurrentPresenter.IsItemEnabled() && !object.ReferenceEquals(this.CurrentPresenter.CurrentItem, SourceCatalog.Source06);
            // Replaces the designer caption with the key of the presenter's Source2.
            base.Text = this.CurrentPresenter.Source2.Key;
            this.searchBox.SetPlaceholder(this.strHelpText, this.objHelpTextColor);
            this.searchBox.DropButton.Visible = false;
            this.SearchIcon.Image = ImageResources.LoadIcon(StringTable.SearchIconImage());
            this.SearchIcon.SizeMode = PictureBoxSizeMode.CenterImage;
            this.PreviewList.Anchor = AnchorStyles.Left | AnchorStyles.Top | AnchorStyles.Right;
            // Switches to DPI scaling against a 96 DPI design baseline after the layout has been
            // built.
            this.AutoScaleDimensions = new SizeF(96f, 96f);
            this.AutoScaleMode = AutoScaleMode.Dpi;
            this.searchBox.VirtualTextBox.BackColor = Color.White;
            this.searchBox.VirtualTextBox.ForeColor = Color.Black;
            this.FilterList.AutoSize = true;
            this.FilterLabelsPanel.AutoSize = true;
        }

        /// <summary>
        /// Fills the filter list, applies the current item's settings, and rebuilds the search
        /// box's drop-down menu. It calls ApplyBasementSettings, which uses lookupDialog, so it
        /// must run after Load has created the dialog.
        /// </summary>
        private void InitDialogs()
        {
            this.FillFilterList();
            this.ApplyBasementSettings(this.CurrentPresenter.CurrentItem);
            this.searchBox.ClearMenuItems();
            if (!Information.IsNothing(this.CurrentPresenter.CurrentItem))
            {
                // Only read-only columns become menu entries, each with its title as caption and
                // its field name as value.
                foreach (ColumnDefinition column in this.CurrentPresenter.CurrentItem.Columns)
                {
                    if (column.ReadOnly)
                    {
                        this.searchBox.AddMenuItem(column.Title, column.FieldName);
                    }
                }
            }
        }

        /// <summary>
        /// Points the lookup dialog at aSource and sets the analytics checkbox in three cases: fast
        /// search off gives unchecked and disabled, a Deleted primary view gives checked and
        /// disabled, and otherwise the box is enabled and mirrors IsSuppressed. Changing Checked
        /// fires AnalyticsCheckBox_CheckedChanged, and changing Enabled updates the parenthesis
        /// labels.
        /// </summary>
        private void ApplyBasementSettings(ListSource aSource)
        {
            this.lookupDialog.SetSearchResult(aSource);
            this.CreateLink.Visible = this.CurrentPresenter.IsItemEnabled() && !object.ReferenceEquals(this.CurrentPresenter.CurrentItem, SourceCatalog.Source06);
            if (!aSource.Options.IsFastSearchEnabled)
            {
                this.AnalyticsCheckBox.Checked = false;
                this.AnalyticsCheckBox.Enabled = false;
            }
            else if (this.CurrentPresenter.PrimaryView() == RecordState.Deleted)
            {
                this.AnalyticsCheckBox.Checked = true;
                this.AnalyticsCheckBox.Enabled = false;
            }
            else
            {
                this.AnalyticsCheckBox.Enabled = true;
                this.AnalyticsCheckBox.Checked = this.CurrentPresenter.IsSuppressed;
            }
            // Runs after the checkbox branch, so when it forces IsSuppressed to true the checkbox
            // keeps the value read before this assignment.
            if (this.CurrentPresenter.Source2.IsRequired && aSource.Options.IsFastSearchEnabled)
            {
                this.CurrentPresenter.IsSuppressed = true;
            }
        }

        /// <summary>
        /// The components container owns ContentToolbar, which was built with it, so disposing the
        /// container releases the toolbar too.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Click either searches, creates or selects, as decided in OkButton_Click; Resize keeps
        /// CreateLink placed to the left of the button.
        /// </summary>
        internal virtual Button OkButton
        {
            get
            {
                return this.btnOk;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                EventHandler handler = new EventHandler(this.OkButton_Click);
                EventHandler handler2 = new EventHandler(this.OkButton_Resize);
                Button button = this.btnOk;
                if (button != null)
                {
                    button.Click -= handler;
                    button.Resize -= handler2;
                }
                this.btnOk = value;
                button = this.btnOk;
                if (button != null)
                {
                    button.Click += handler;
                    button.Resize += handler2;
                }
            }
        }

        internal virtual Panel FooterPanel
        {
            get
            {
                return this.pnl;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                EventHandler handler = new EventHandler(this.FooterPanel_Click);
                Panel panel = this.pnl;
                if (panel != null)
                {
                    panel.Click -= handler;
                }
                this.pnl = value;
                panel = this.pnl;
                if (panel != null)
                {
                    panel.Click += handler;
                }
            }
        }

        internal virtual SplitContainer MainSplitter
        {
            get
            {
                return this.splitContainer;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                this.splitContainer = value;
            }
        }

        /// <summary>
        /// Builds the control tree. SearchPanel holds the search field, filter link and indicator
        /// at the top; MainSplitter holds the grid, help label and support panel on the left and
        /// the preview list on the right; FooterPanel holds the OK button and create link.
        /// FilterList is added straight to the form and starts hidden so it can float above the
        /// panels. AcceptButton makes Enter run OkButton_Click, and KeyPreview lets
        /// SearchForm_KeyDown see keys first.
        /// </summary>
        [DebuggerStepThrough]
        private void InitializeComponent()
        {
            this.components = new Container();
            this.OkButton = new Button();
            this.FooterPanel = new Panel();
            this.CreateLink = new LinkLabel();
            this.IndicatorPicture = new PictureBox();
            this.MainSplitter = new SplitContainer();
            this.SupportPanel = new Panel();
            this.SupportLink = new LinkLabel();
            this.VersionLabel = new Label();
            this.ContactLabel = new Label();
            this.OrderLabel = new Label();
            this.ProfileLink = new LinkLabel();
            this.DordadorLink = new LinkLabel();
            this.TitleLabel = new Label();
            this.HelpLabel = new Label();
            this.resultGrid = new ColumnViewerSetup();
            this.PreviewList = new ListBox();
            this.SearchPanel = new Panel();
            this.FilterLabelsPanel = new Panel();
            this.FiltersLink = new LinkLabel();
            this.LeftParenLabel = new Label();
            this.RightParenLabel = new Label();
            this.AnalyticsCheckBox = new CheckBox();
            this.FilterTitleLabel = new Label();
            this.CarrierPanel = new Panel();
            this.SearchIcon = new PictureBox();
            this.ContentToolbar = new SmartToolBar(this.components);
            this.FilterList = new ListBox();
            this.FooterPanel.SuspendLayout();
            ((ISupportInitialize) this.IndicatorPicture).BeginInit();
            ((ISupportInitialize) this.MainSplitter).BeginInit();
            this.MainSplitter.Panel1.SuspendLayout();
            this.MainSplitter.Panel2.SuspendLayout();
            this.MainSplitter.SuspendLayout();
            this.SupportPanel.SuspendLayout();
            this.SearchPanel.SuspendLayout();
            this.FilterLabelsPanel.SuspendLayout();
            this.CarrierPanel.SuspendLayout();
            ((ISupportInitialize) this.SearchIcon).BeginInit();
            ((ISupportInitialize) this.ContentToolbar).BeginInit();
            base.SuspendLayout();
            this.OkButton.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            this.OkButton.AutoSize = true;
            this.OkButton.FlatStyle = FlatStyle.System;
            this.OkButton.Font = new Font(StringTable.FontName(), 9.75f, FontStyle.Regular, GraphicsUnit.Point, (byte) 0xcc);
            this.OkButton.Location = new Point(0x260, 8);
            this.OkButton.Margin = new Padding(20, 3, 20, 3);
            this.OkButton.Name = StringTable.CachedString864();
            this.OkButton.Size = new Size(90, 0x20);
            this.OkButton.TabIndex = 10;
            this.OkButton.Text = StringTable.OkButtonText();
            this.FooterPanel.BackColor = SystemColors.Control;
            this.FooterPanel.Controls.Add(this.CreateLink);
            this.FooterPanel.Controls.Add(this.OkButton);
            this.FooterPanel.Dock = DockStyle.Bottom;
            this.FooterPanel.Location = new Point(0, 0x1ee);
            this.FooterPanel.Name = StringTable.FooterPanelName();
            this.FooterPanel.Size = new Size(0x2c9, 0x2e);
            this.FooterPanel.TabIndex = 0;
            this.CreateLink.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            this.CreateLink.AutoSize = true;
            this.CreateLink.Font = new Font(StringTable.FontName(), 11.25f, FontStyle.Regular, GraphicsUnit.Point, (byte) 0xcc);
            this.CreateLink.LinkColor = Color.Blue;
            this.CreateLink.Location = new Point(0x1fa, 14);
            this.CreateLink.Name = StringTable.CreateLinkName();
            this.CreateLink.Size = new Size(0x4f, 0x12);
            this.CreateLink.TabIndex = 13;
            this.CreateLink.TabStop = true;
            this.CreateLink.Text = StringTable.CreateLinkText();
            this.IndicatorPicture.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            this.IndicatorPicture.BackColor = Color.Transparent;
            this.IndicatorPicture.Location = new Point(0x25f, 60);
            this.IndicatorPicture.Name = StringTable.IndicatorPictureName();
            this.IndicatorPicture.Size = new Size(10, 10);
            this.IndicatorPicture.TabIndex = 11;
            this.IndicatorPicture.TabStop = false;
            this.MainSplitter.Anchor = AnchorStyles.Bottom | AnchorStyles.Right | AnchorStyles.Left | AnchorStyles.Top;
            this.MainSplitter.BackColor = SystemColors.Control;
            this.MainSplitter.Location = new Point(0, 0x55);
            this.MainSplitter.Name = StringTable.MainSplitterName();
            this.MainSplitter.Panel1.BackColor = Color.White;
            this.MainSplitter.Panel1.Controls.Add(this.SupportPanel);
            this.MainSplitter.Panel1.Controls.Add(this.HelpLabel);
            this.MainSplitter.Panel1.Controls.Add(this.resultGrid);
            this.MainSplitter.Panel2.AutoScroll = true;
            this.MainSplitter.Panel2.BackColor = Color.WhiteSmoke;
            this.MainSplitter.Panel2.Controls.Add(this.PreviewList);
            this.MainSplitter.Size = new Size(0x2c9, 0x199);
            this.MainSplitter.SplitterDistance = 446;
            this.MainSplitter.SplitterWidth = 1;
            this.MainSplitter.TabIndex = 0;
            this.SupportPanel.Controls.Add(this.SupportLink);
            this.SupportPanel.Controls.Add(this.VersionLabel);
            this.SupportPanel.Controls.Add(this.ContactLabel);
            this.SupportPanel.Controls.Add(this.OrderLabel);
            this.SupportPanel.Controls.Add(this.ProfileLink);
            this.SupportPanel.Controls.Add(this.DordadorLink);
            this.SupportPanel.Controls.Add(this.TitleLabel);
            this.SupportPanel.Location = new Point(0, 0);
            this.SupportPanel.Name = StringTable.SupportPanelName();
            this.SupportPanel.Size = new Size(446, 0x199);
            this.SupportPanel.TabIndex = 6;
            this.SupportPanel.Visible = false;
            this.SupportLink.AutoSize = true;
            this.SupportLink.Font = new Font(StringTable.FontName(), 10f);
            this.SupportLink.LinkArea = new LinkArea(20, 0x11);
            this.SupportLink.Location = new Point(0x29, 0xed);
            this.SupportLink.Name = StringTable.SupportLinkName();
            this.SupportLink.Size = new Size(250, 0x15);
            this.SupportLink.TabIndex = 8;
            this.SupportLink.TabStop = true;
            this.SupportLink.Text = StringTable.SupportLinkText() + AppConfig.Default.PacketPrefix;
            this.SupportLink.UseCompatibleTextRendering = true;
            this.VersionLabel.AutoSize = true;
            this.VersionLabel.Font = new Font(StringTable.FontName(), 9f);
            this.VersionLabel.Location = new Point(0x26, 0xd8);
            this.VersionLabel.Name = StringTable.VersionLabelName();
            this.VersionLabel.Size = new Size(0x76, 14);
            this.VersionLabel.TabIndex = 7;
            this.VersionLabel.Text = StringTable.VersionLabelText();
            this.ContactLabel.AutoSize = true;
            this.ContactLabel.Font = new Font(StringTable.FontName(), 9f);
            this.ContactLabel.Location = new Point(0x26, 0xc0);
            this.ContactLabel.Name = StringTable.CachedString842();
            this.ContactLabel.Size = new Size(0x76, 14);
            this.ContactLabel.TabIndex = 5;
            this.ContactLabel.Text = StringTable.ContactLabelText();
            this.OrderLabel.AutoSize = true;
            this.OrderLabel.Font = new Font(StringTable.FontName(), 9f);
            this.OrderLabel.Location = new Point(0x26, 0xa9);
            this.OrderLabel.Name = StringTable.OrderLabelName();
            this.OrderLabel.Size = new Size(0xda, 14);
            this.OrderLabel.TabIndex = 4;
            this.OrderLabel.Text = StringTable.OrderLabelText();
            this.ProfileLink.AutoSize = true;
            this.ProfileLink.Font = new Font(StringTable.FontName(), 10f);
            this.ProfileLink.LinkArea = new LinkArea(2, 15);
            this.ProfileLink.Location = new Point(0x117, 0x94);
            this.ProfileLink.Name = StringTable.ProfileLinkName();
            this.ProfileLink.Size = new Size(130, 0x15);
            this.ProfileLink.TabIndex = 3;
            this.ProfileLink.TabStop = true;
            this.ProfileLink.Text = StringTable.ProfileLinkText();
            this.ProfileLink.UseCompatibleTextRendering = true;
            this.DordadorLink.AutoSize = true;
            this.DordadorLink.Font = new Font(StringTable.FontName(), 10f);
            this.DordadorLink.LinkArea = new LinkArea(0x1f, 0x26);
            this.DordadorLink.Location = new Point(0x27, 0x94);
            this.DordadorLink.Name = StringTable.CachedString850();
            this.DordadorLink.Size = new Size(0xfd, 0x15);
            this.DordadorLink.TabIndex = 2;
            this.DordadorLink.TabStop = true;
            this.DordadorLink.Text = StringTable.SiteLinkText();
            this.DordadorLink.UseCompatibleTextRendering = true;
            this.TitleLabel.AutoSize = true;
            this.TitleLabel.Font = new Font(StringTable.FontName(), 12f, FontStyle.Bold, GraphicsUnit.Point, (byte) 0xcc);
            this.TitleLabel.Location = new Point(0x25, 0x65);
            this.TitleLabel.Name = StringTable.CachedString861();
            this.TitleLabel.Size = new Size(0x15a, 0x26);
            this.TitleLabel.TabIndex = 0;
            this.TitleLabel.Text = StringTable.TitleLabelText();
            this.HelpLabel.Dock = DockStyle.Fill;
            this.HelpLabel.Font = new Font(StringTable.FontName(), 20.25f, FontStyle.Italic, GraphicsUnit.Point, (byte) 0xcc);
            this.HelpLabel.Location = new Point(0, 0);
            this.HelpLabel.Name = StringTable.HelpLabelName();
            this.HelpLabel.Size = new Size(446, 0x199);
            this.HelpLabel.TabIndex = 5;
            this.HelpLabel.Text = StringTable.HelpLabelName();
            this.HelpLabel.TextAlign = ContentAlignment.MiddleCenter;
            this.resultGrid.BackColor = SystemColors.Control;
            this.resultGrid.Dock = DockStyle.Fill;
            this.resultGrid.Font = new Font(StringTable.FontName(), 12f, FontStyle.Regular, GraphicsUnit.Point, (byte) 0xcc);
            this.resultGrid.ForeColor = SystemColors.Control;
            this.resultGrid.Location = new Point(0, 0);
            this.resultGrid.Name = StringTable.ResultGridName();
            this.resultGrid.Size = new Size(446, 0x199);
            this.resultGrid.TabIndex = 3;
            this.PreviewList.Anchor = AnchorStyles.Top | AnchorStyles.Right | AnchorStyles.Left;
            this.PreviewList.BackColor = Color.WhiteSmoke;
            this.PreviewList.BorderStyle = BorderStyle.None;
            this.PreviewList.DrawMode = DrawMode.OwnerDrawVariable;
            this.PreviewList.Font = new Font(StringTable.FontName(), 9.75f, FontStyle.Regular, GraphicsUnit.Point, (byte) 0xcc);
            this.PreviewList.ItemHeight = 0x10;
            this.PreviewList.Location = new Point(0x11, 20);
            this.PreviewList.MinimumSize = new Size(10, 10);
            this.PreviewList.Name = StringTable.PreviewListName();
            this.PreviewList.SelectionMode = SelectionMode.None;
            this.PreviewList.Size = new Size(0xe8, 0x60);
            this.PreviewList.TabIndex = 2;
            this.PreviewList.TabStop = false;
            this.SearchPanel.Anchor = AnchorStyles.Top | AnchorStyles.Right | AnchorStyles.Left;
            this.SearchPanel.BackColor = SystemColors.Control;
            this.SearchPanel.Controls.Add(this.FilterLabelsPanel);
            this.SearchPanel.Controls.Add(this.LeftParenLabel);
            this.SearchPanel.Controls.Add(this.RightParenLabel);
            this.SearchPanel.Controls.Add(this.AnalyticsCheckBox);
            this.SearchPanel.Controls.Add(this.FilterTitleLabel);
            this.SearchPanel.Controls.Add(this.IndicatorPicture);
            this.SearchPanel.Controls.Add(this.CarrierPanel);
            this.SearchPanel.ForeColor = SystemColors.Control;
            this.SearchPanel.Location = new Point(0, 0);
            this.SearchPanel.Name = StringTable.SearchPanelName();
            this.SearchPanel.Size = new Size(0x2c9, 0x53);
            this.SearchPanel.TabIndex = 6;
            this.FilterLabelsPanel.Controls.Add(this.FiltersLink);
            this.FilterLabelsPanel.Location = new Point(0xb7, 0x38);
            this.FilterLabelsPanel.Name = StringTable.FilterLabelsPanelName();
            this.FilterLabelsPanel.Size = new Size(200, 0x10);
            this.FilterLabelsPanel.TabIndex = 14;
            this.FilterLabelsPanel.BackgroundImageLayout = ImageLayout.None;
            this.FiltersLink.AutoSize = true;
            this.FiltersLink.Font = new Font(StringTable.FontName(), 9f, FontStyle.Regular, GraphicsUnit.Point, (byte) 0xcc);
            this.FiltersLink.ForeColor = Color.Blue;
            this.FiltersLink.Location = new Point(0, 0);
            this.FiltersLink.Name = StringTable.FiltersLinkName();
            this.FiltersLink.Size = new Size(0x53, 14);
            this.FiltersLink.TabIndex = 14;
            this.FiltersLink.TabStop = true;
            this.FiltersLink.Text = StringTable.FiltersLinkText();
            this.LeftParenLabel.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            this.LeftParenLabel.FlatStyle = FlatStyle.System;
            this.LeftParenLabel.Font = new Font(StringTable.FontName(), 9f, FontStyle.Regular, GraphicsUnit.Point, (byte) 0xcc);
            this.LeftParenLabel.ForeColor = Color.DimGray;
            this.LeftParenLabel.Location = new Point(0x255, 0x39);
            this.LeftParenLabel.Name = StringTable.LeftParenLabelName();
            this.LeftParenLabel.Size = new Size(10, 0x13);
            this.LeftParenLabel.TabIndex = 16;
            this.LeftParenLabel.Text = StringTable.LeftParenText();
            this.LeftParenLabel.TextAlign = ContentAlignment.MiddleRight;
            this.RightParenLabel.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            this.RightParenLabel.FlatStyle = FlatStyle.System;
            this.RightParenLabel.Font = new Font(StringTable.FontName(), 9f, FontStyle.Regular, GraphicsUnit.Point, (byte) 0xcc);
            this.RightParenLabel.ForeColor = Color.DimGray;
            this.RightParenLabel.Location = new Point(0x269, 0x39);
            this.RightParenLabel.Name = StringTable.RightParenLabelName();
            this.RightParenLabel.Size = new Size(10, 0x11);
            this.RightParenLabel.TabIndex = 15;
            this.RightParenLabel.Text = StringTable.RightParenText();
            this.RightParenLabel.TextAlign = ContentAlignment.MiddleLeft;
            this.AnalyticsCheckBox.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            this.AnalyticsCheckBox.AutoSize = true;
            this.AnalyticsCheckBox.Font = new Font(StringTable.FontName(), 9f, FontStyle.Regular, GraphicsUnit.Point, (byte) 0xcc);
            this.AnalyticsCheckBox.ForeColor = Color.DimGray;
            this.AnalyticsCheckBox.Location = new Point(0x206, 0x38);
            this.AnalyticsCheckBox.Margin = new Padding(0);
            this.AnalyticsCheckBox.Name = StringTable.AnalyticsCheckBoxName();
            this.AnalyticsCheckBox.Size = new Size(0x56, 0x12);
            this.AnalyticsCheckBox.TabIndex = 12;
            this.AnalyticsCheckBox.Text = StringTable.AnalyticsCheckBoxText();
            this.AnalyticsCheckBox.UseVisualStyleBackColor = true;
            this.FilterTitleLabel.AutoSize = true;
            this.FilterTitleLabel.Font = new Font(StringTable.FontName(), 9f, FontStyle.Regular, GraphicsUnit.Point, (byte) 0xcc);
            this.FilterTitleLabel.ForeColor = Color.DimGray;
            this.FilterTitleLabel.Location = new Point(0x1f, 0x39);
            this.FilterTitleLabel.Name = StringTable.FilterTitleLabelName();
            this.FilterTitleLabel.Size = new Size(0x92, 14);
            this.FilterTitleLabel.TabIndex = 7;
            this.FilterTitleLabel.Text = StringTable.FilterTitleLabelText();
            this.CarrierPanel.Anchor = AnchorStyles.Top | AnchorStyles.Right | AnchorStyles.Left;
            this.CarrierPanel.BackColor = Color.White;
            this.CarrierPanel.BorderStyle = BorderStyle.FixedSingle;
            this.CarrierPanel.Controls.Add(this.SearchIcon);
            this.CarrierPanel.Controls.Add(this.ContentToolbar);
            this.CarrierPanel.Location = new Point(0x12, 0x11);
            this.CarrierPanel.Margin = new Padding(0x12);
            this.CarrierPanel.Name = StringTable.CarrierPanelName();
            this.CarrierPanel.Size = new Size(680, 0x22);
            this.CarrierPanel.TabIndex = 5;
            this.SearchIcon.AccessibleRole = AccessibleRole.None;
            this.SearchIcon.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            this.SearchIcon.BackColor = Color.Transparent;
            this.SearchIcon.Location = new Point(0x25d, -1);
            this.SearchIcon.Name = StringTable.SearchIconName();
            this.SearchIcon.Size = new Size(0x52, 0x21);
            this.SearchIcon.TabIndex = 1;
            this.SearchIcon.TabStop = false;
            this.ContentToolbar.Anchor = AnchorStyles.Left | AnchorStyles.Top | AnchorStyles.Right;
            this.ContentToolbar.BackColor = Color.White;
            this.ContentToolbar.Dock = DockStyle.None;
            this.ContentToolbar.Font = new Font(StringTable.FontName(), 12f, FontStyle.Regular, GraphicsUnit.Point, (byte) 0xcc);
            this.ContentToolbar.Location = new Point(0, 0);
            this.ContentToolbar.Name = StringTable.ContentToolbarName();
            this.ContentToolbar.Size = new Size(0x2a6, 0x1a);
            this.ContentToolbar.TabIndex = 0;
            this.ContentToolbar.TabStop = true;
            this.ContentToolbar.Text = StringTable.ContentToolbarName();
            this.FilterList.Font = new Font(StringTable.FontName(), 9f, FontStyle.Regular, GraphicsUnit.Point, (byte) 0xcc);
            this.FilterList.FormattingEnabled = true;
            this.FilterList.ItemHeight = 14;
            this.FilterList.Location = new Point(0xb9, 70);
            this.FilterList.Name = StringTable.FilterListName();
            this.FilterList.Size = new Size(120, 4);
            this.FilterList.TabIndex = 6;
            this.FilterList.Visible = false;
            base.AcceptButton = this.OkButton;
            base.BackColor = Color.LightGray;
            base.ClientSize = new Size(0x2c9, 540);
            base.Controls.Add(this.FilterList);
            base.Controls.Add(this.SearchPanel);
            base.Controls.Add(this.MainSplitter);
            base.Controls.Add(this.FooterPanel);
            base.Font = new Font(StringTable.FontName(), 8.25f);
            base.KeyPreview = true;
            base.MinimizeBox = false;
            base.MinimumSize = new Size(550, 550);
            base.Name = StringTable.FormName();
            base.ShowIcon = false;
            base.ShowInTaskbar = false;
            base.StartPosition = FormStartPosition.CenterParent;
            base.Text = StringTable.FormText();
            this.FooterPanel.ResumeLayout(false);
            this.FooterPanel.PerformLayout();
            ((ISupportInitialize) this.IndicatorPicture).EndInit();
            this.MainSplitter.Panel1.ResumeLayout(false);
            this.MainSplitter.Panel2.ResumeLayout(false);
            ((ISupportInitialize) this.MainSplitter).EndInit();
            this.MainSplitter.ResumeLayout(false);
            this.SupportPanel.ResumeLayout(false);
            this.SupportPanel.PerformLayout();
            this.SearchPanel.ResumeLayout(false);
            this.SearchPanel.PerformLayout();
            this.FilterLabelsPanel.ResumeLayout(false);
            this.FilterLabelsPanel.PerformLayout();
            this.CarrierPanel.ResumeLayout(false);
            ((ISupportInitialize) this.SearchIcon).EndInit();
            ((ISupportInitialize) this.ContentToolbar).EndInit();
            base.ResumeLayout(false);
        }

        public PlaceholderTextTool SearchBoxItem
        {
            get
            {
                return this.searchBox;
            }
        }

        /// <summary>
        /// The setter casts to ContactLookupDialog, so assigning any other IPathResolver throws
        /// InvalidCastException.
        /// </summary>
        public IPathResolver Children
        {
            get
            {
                return this.lookupDialog;
            }
            set
            {
                this.lookupDialog = (ContactLookupDialog) value;
            }
        }

        /// <summary>
        /// The setter casts to GridRowSelector, so any other IDataTableSource throws
        /// InvalidCastException.
        /// </summary>
        public IDataTableSource Node
        {
            get
            {
                return this.presenter;
            }
            set
            {
                this.presenter = (GridRowSelector) value;
            }
        }

        public GridRowSelector CurrentPresenter
        {
            get
            {
                return this.presenter;
            }
        }

        public override IRowSource State
        {
            get
            {
                return this.presenter;
            }
        }

        public ContactLookupDialog CurrentSession
        {
            get
            {
                return this.lookupDialog;
            }
        }

        /// <summary>
        /// Order matters here: the lookup dialog is created first because every later step either
        /// sends it commands or reaches it through ApplyBasementSettings, and the triangle image is
        /// built before the filter background is first drawn.
        /// </summary>
        private void SearchForm_Load(object sender, EventArgs e)
        {
            this.lookupDialog = new ContactLookupDialog(this);
            this.Children.Path(StringTable.PathLoading());
            this.InitDialogs();
            this.InitializeSearchBox();
            // Overwrites the checkbox value that InitDialogs chose; the change fires
            // CheckedChanged, which may persist the config flag and always updates the dialog's
            // read-only state.
            this.AnalyticsCheckBox.Checked = this.ComputeAnalyticsChecked();
            this.searchBox.AddSelectionHandler(new PlaceholderTextTool.SelectionChangedHandler(this.OnSearchSelectionChanged));
            this.searchBox.VirtualTextBox.TextChanged += new EventHandler(this.SearchText_TextChanged);
            this.resultGrid.Grid.SelectedRowsChanged += new EventHandler(this.Grid_SelectedRowsChanged);
            this.MainSplitter.Panel2.Click += new EventHandler(this.Panel2_Click);
            // Hooks Control_Click into every control present now, recursively, so a click anywhere
            // closes the floating filter list; controls added later are not covered.
            this.AttachHideHandler(base.Controls);
            this.resultGrid.Grid.MouseClick += new MouseEventHandler(this.Control_Click);
            // Control_Click is removed again from the filter link and its panel, so their own
            // toggle handlers are not undone by the hide handler when they are clicked.
            this.FiltersLink.Click -= new EventHandler(this.Control_Click);
            this.FilterLabelsPanel.Click -= new EventHandler(this.Control_Click);
            this.CreateTriangleImage();
            this.FiltersLink.Resize += new EventHandler(this.FiltersLink_Resize);
            this.DrawFilterPanelBackground();
            // Final value for the create link's visibility, overriding the assignments made in
            // InitializeSearchBox and ApplyBasementSettings.
            this.CreateLink.Visible = this.presenter.Source2.IsVisible;
        }

        /// <summary>
        /// Depth-first walk that subscribes Control_Click on each control and then recurses into
        /// its children.
        /// </summary>
        private void AttachHideHandler(Control.ControlCollection aControls)
        {
            foreach (Control control in aControls)
            {
                control.Click += new EventHandler(this.Control_Click);
                if (control.Controls.Count > 0)
                {
                    this.AttachHideHandler(control.Controls);
                }
            }
        }

        /// <summary>
        /// Without an Items collection, the list is the current item followed by its children;
        /// otherwise each item is followed by its own children. For example, Items [A with children
        /// a1 and a2, B] gives A, a1, a2, B before MoveMainFirst reorders it. The current item is
        /// then selected and the link text updated.
        /// </summary>
        private void FillFilterList()
        {
            List<ListSource> list = new List<ListSource>();
            if (Information.IsNothing(this.CurrentPresenter.Items))
            {
                list.Add(this.CurrentPresenter.CurrentItem);
                if (!Information.IsNothing(this.CurrentPresenter.CurrentItem.Children))
                {
                    list.AddRange(this.CurrentPresenter.CurrentItem.Children);
                }
            }
            else
            {
                foreach (ListSource info in this.CurrentPresenter.Items)
                {
                    list.Add(info);
                    if (!Information.IsNothing(info.Children))
                    {
                        list.AddRange(info.Children);
                    }
                }
            }
            // Assigning DataSource can raise SelectedIndexChanged, which reapplies source settings
            // through ApplyBasementSettings.
            this.FilterList.DataSource = this.MoveMainFirst(list);
            this.FilterList.SelectedItem = this.CurrentPresenter.CurrentItem;
            this.UpdateFiltersLink();
        }

        /// <summary>
        /// Moves the first IsDirty source to the front of the same list instance, mutating and
        /// returning it; later dirty items stay in place. For example, [A, B*, C*] becomes [B, A,
        /// C].
        /// </summary>
        private List<ListSource> MoveMainFirst(List<ListSource> ACollection)
        {
            List<ListSource> list = ACollection;
            ListSource info = list.FirstOrDefault<ListSource>(objSource => objSource.IsDirty);
            if (!Information.IsNothing(info))
            {
                ACollection.Remove(info);
                ACollection.Insert(0, info);
            }
            return ACollection;
        }

        /// <summary>
        /// Reapplies the settings for the newly selected source; the link caption is updated only
        /// by FilterList_Click.
        /// </summary>
        private void FilterList_SelectedIndexChanged(object sender, EventArgs e)
        {
            this.ApplyBasementSettings((ListSource) this.FilterList.SelectedItem);
        }

        private void FiltersLink_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            this.FilterList.Visible = !this.FilterList.Visible;
        }

        private void FilterLabelsPanel_MouseClick(object sender, MouseEventArgs e)
        {
            this.FilterList.Visible = !this.FilterList.Visible;
        }

        /// <summary>
        /// Shows the selected source as the link text and makes the whole text clickable. With
        /// AutoSize on, a new text can resize the link, which triggers FiltersLink_Resize and a
        /// background redraw.
        /// </summary>
        private void UpdateFiltersLink()
        {
            this.FiltersLink.Text = this.FilterList.SelectedItem.ToString();
            this.FiltersLink.LinkArea = new LinkArea(0, this.FiltersLink.Text.Length);
        }

        private void FilterList_Click(object sender, EventArgs e)
        {
            this.UpdateFiltersLink();
            this.FilterList.Visible = false;
        }

        private void Grid_SelectedRowsChanged(object sender, EventArgs e)
        {
            this.RefreshPreview();
            this.UpdateOkButton();
        }

        /// <summary>
        /// Setting Text raises TextChanged, so this can start a search before the placeholder state
        /// is set.
        /// </summary>
        public void SetSearchText(string aText)
        {
            this.searchBox.VirtualTextBox.Text = aText;
            this.searchBox.SetPlaceholderActive(true);
        }

        /// <summary>
        /// Changes the caption only when the primary view is Deleted; in other modes the existing
        /// text stays.
        /// </summary>
        private void UpdateOkButton()
        {
            if (this.CurrentPresenter.PrimaryView() == RecordState.Deleted)
            {
                this.OkButton.Text = StringTable.CloseButtonText();
            }
        }

        /// <summary>
        /// Keeps the search box five pixels narrower than its hosting toolbar.
        /// </summary>
        private void ContentToolbar_Resize(object sender, EventArgs e)
        {
            this.searchBox.SetTotalWidth(checked (this.ContentToolbar.Width - 5));
        }

        /// <summary>
        /// Clears the preview and collapses it to its minimum height. It rebuilds the preview only
        /// when the presenter's filtered list holds exactly one row and the grid's first selected
        /// row exists and is visible. The row's type then chooses the layout; the specific row
        /// types are tested first, and the plain DataRow test last catches any other row.
        /// </summary>
        public void RefreshPreview()
        {
            this.PreviewList.Items.Clear();
            this.PreviewList.Size = new Size(this.PreviewList.Size.Width, this.PreviewList.MinimumSize.Height);
            this.PreviewList.AutoSize = true;
            ArrayList list = this.CurrentPresenter.Filtered(false);
            if ((!Information.IsNothing(list) && (list.Count == 1)) && (!Information.IsNothing(this.resultGrid.Grid.SelectedRows[0]) && this.resultGrid.Grid.SelectedRows[0].Visible))
            {
                DataRow mDataRow = (DataRow) this.CurrentPresenter.Filtered(false)[0];
                // A 16 pt font is used for the heading line and 11 pt for the rest, with the
                // italic variants used for grey captions.
                Font font = new Font(StringTable.FontName(), 16f);
                Font font2 = new Font(StringTable.FontName(), 11f);
                Font font3 = new Font(StringTable.FontName(), 11f, FontStyle.Italic);
                Font font4 = new Font(StringTable.FontName(), 11f);
                Font font5 = new Font(StringTable.FontName(), 11f, FontStyle.Italic);
                Font font6 = new Font(StringTable.FontName(), 11f);
                Font font7 = new Font(StringTable.FontName(), 11f, FontStyle.Italic);
                Font font8 = new Font(StringTable.FontName(), 11f);
                if (mDataRow is BankContactCollection.ContactRow)
                {
                    BankContactCollection.ContactRow contact = (BankContactCollection.ContactRow) mDataRow;
                    // Contacts of the Person2 group get a name formatted from last, first and full
                    // name; any other contact shows Name unchanged.
                    if (contact.TypeId == RecordHelper.GetEnumGuid(RecordHelper.CreditorGroup.Person2))
                    {
                        this.AddItem(new DisplayItem(TextUtils.FormatPersonName(contact.LastName, contact.FirstName, contact.Name), Color.Black, font));
                    }
                    else
                    {
                        this.AddItem(new DisplayItem(contact.Name, Color.Black, font));
                    }
                    // A blank DisplayItem comes before each section as a spacer, and a section is
                    // added only when its text is not empty.
                    string str = TextUtils.JoinParts(contact.PostIndex, contact.City, contact.Street, contact.Building, TextUtils.JoinMode.Standard);
                    if (!string.IsNullOrEmpty(str))
                    {
                        this.PreviewList.Items.Add(new DisplayItem());
                        this.AddItem(new DisplayItem(str, Color.Black, font2));
                    }
                    if (!string.IsNullOrEmpty(contact.Notes))
                    {
                        this.PreviewList.Items.Add(new DisplayItem());
                        this.AddItem(new DisplayItem(StringTable.DetailsCaption(), Color.Gray, font3));
                        this.AddItem(new DisplayItem(contact.Notes, Color.Black, font4));
                    }
                    this.AddDates(contact.CreatedAt, contact.UpdatedAt, font7, font8);
                    return;
                }
                if (mDataRow is DebtorTable.DebtorRow)
                {
                    DebtorTable.DebtorRow debtor = (DebtorTable.DebtorRow) mDataRow;
                    this.AddItem(new DisplayItem(debtor.Name, Color.Black, font));
                    if (!string.IsNullOrEmpty(debtor.Description))
                    {
                        this.PreviewList.Items.Add(new DisplayItem());
                        this.AddItem(new DisplayItem(debtor.Description, Color.Black, font2));
                    }
                    // The post index and address are joined with a space and trimmed, so when both
                    // are empty the lone space trims away and the section is skipped.
                    string str2 = (debtor.PostIndex + StringTable.Space() + debtor.Address).Trim();
                    if (!string.IsNullOrEmpty(str2))
                    {
                        this.PreviewList.Items.Add(new DisplayItem());
                        this.AddItem(new DisplayItem(StringTable.DetailsCaption(), Color.Gray, font3));
                        this.AddItem(new DisplayItem(str2, Color.Black, font4));
                    }
                    this.AddDates(debtor.CreatedAt, debtor.UpdatedAt, font7, font8);
                    return;
                }
                if (mDataRow is ManagerDataSet.ManagerRow)
                {
                    ManagerDataSet.ManagerRow manager = (ManagerDataSet.ManagerRow) mDataRow;
                    // The heading joins three columns with spaces; Column30 is passed to AddDates
                    // as the creation value with no update value.
                    this.AddItem(new DisplayItem(manager.Column03 + StringTable.Space() + manager.Column02 + StringTable.Space() + manager.Column04, Color.Black, font));
                    if (!string.IsNullOrEmpty(manager.Column09))
                    {
                        this.PreviewList.Items.Add(new DisplayItem());
                        this.AddItem(new DisplayItem(manager.Column09, Color.Black, font2));
                    }
                    this.AddDates(manager.Column30, string.Empty, font7, font8);
                    return;
                }
                if (mDataRow is DebtorsDataSet.DebtorsRow)
                {
                    DebtorsDataSet.DebtorsRow debtors = (DebtorsDataSet.DebtorsRow) mDataRow;
                    this.AddItem(new DisplayItem(debtors.Code, Color.Black, font));
                    if (!string.IsNullOrEmpty(debtors.Name))
                    {
                        this.PreviewList.Items.Add(new DisplayItem());
                        this.AddItem(new DisplayItem(debtors.Name, Color.Black, font2));
                    }
                    // Notes is passed to AddDates as the creation value, so it appears under the
                    // created caption.
                    this.AddDates(debtors.Notes, string.Empty, font7, font8);
                    return;
                }
                if (mDataRow is RegistrationSet.RegistrationRow)
                {
                    // Registration and organization rows get only a heading and an optional
                    // description, with no date section.
                    RegistrationSet.RegistrationRow registration = (RegistrationSet.RegistrationRow) mDataRow;
                    this.AddItem(new DisplayItem(registration.Name, Color.Black, font));
                    if (!string.IsNullOrEmpty(registration.Description))
                    {
                        this.PreviewList.Items.Add(new DisplayItem());
                        this.AddItem(new DisplayItem(registration.Description, Color.Black, font2));
                        return;
                    }
                }
                else if (mDataRow is OrganizationSet.OrganizationRow)
                {
                    OrganizationSet.OrganizationRow organization = (OrganizationSet.OrganizationRow) mDataRow;
                    this.AddItem(new DisplayItem(organization.Name, Color.Black, font));
                    if (!string.IsNullOrEmpty(organization.Description))
                    {
                        this.PreviewList.Items.Add(new DisplayItem());
                        this.AddItem(new DisplayItem(organization.Description, Color.Black, font2));
                        return;
                    }
                }
                else
                {
                    if (mDataRow is AccountDataSet.AccountRow)
                    {
                        AccountDataSet.AccountRow account = (AccountDataSet.AccountRow) mDataRow;
                        this.AddItem(new DisplayItem(account.Email, Color.Black, font));
                        return;
                    }
                    if (mDataRow is AccountSet.AccountEntry)
                    {
                        AccountSet.AccountEntry entry = (AccountSet.AccountEntry) mDataRow;
                        this.AddItem(new DisplayItem(entry.Name, Color.Black, font));
                        return;
                    }
                    if (mDataRow is AccountDataSet.GroupRow)
                    {
                        AccountDataSet.GroupRow group = (AccountDataSet.GroupRow) mDataRow;
                        this.AddItem(new DisplayItem(group.GroupName, Color.Black, font));
                        return;
                    }
                    if (mDataRow is ProcedureDataSet.ProcedureRow)
                    {
                        ProcedureDataSet.ProcedureRow procedure = (ProcedureDataSet.ProcedureRow) mDataRow;
                        this.AddItem(new DisplayItem(procedure.Name, Color.Black, font));
                        return;
                    }
                    // Any other row type is read through the ContactSyncManager column keys: a
                    // heading, two optional captioned sections and the date pair.
                    if (mDataRow is DataRow)
                    {
                        this.AddItem(new DisplayItem(Conversions.ToString(mDataRow[ContactSyncManager.ColumnKeys.DateColumn]), Color.Black, font));
                        if (!string.IsNullOrEmpty(Conversions.ToString(mDataRow[ContactSyncManager.ColumnKeys.NameColumnAlt])))
                        {
                            this.PreviewList.Items.Add(new DisplayItem());
                            this.AddItem(new DisplayItem(Conversions.ToString(mDataRow[ContactSyncManager.ColumnKeys.NameColumnAlt]), Color.Black, font2));
                        }
                        if (!string.IsNullOrEmpty(Conversions.ToString(mDataRow[ContactSyncManager.ColumnKeys.NameColumn])))
                        {
                            this.PreviewList.Items.Add(new DisplayItem());
                            this.AddItem(new DisplayItem(StringTable.DetailsCaption(), Color.Gray, font3));
                            this.AddItem(new DisplayItem(Conversions.ToString(mDataRow[ContactSyncManager.ColumnKeys.NameColumn]), Color.Black, font4));
                        }
                        if (!string.IsNullOrEmpty(Conversions.ToString(mDataRow[ContactSyncManager.ColumnKeys.EmailColumnAlt])))
                        {
                            this.PreviewList.Items.Add(new DisplayItem());
                            this.AddItem(new DisplayItem(StringTable.DisplayNameCaption(), Color.Gray, font5));
                            this.AddItem(new DisplayItem(Conversions.ToString(mDataRow[ContactSyncManager.ColumnKeys.EmailColumnAlt]), Color.Black, font6));
                        }
                        this.AddDates(Conversions.ToString(mDataRow[ContactSyncManager.ColumnKeys.LabelColumn]), Conversions.ToString(mDataRow[ContactSyncManager.ColumnKeys.StatusColumnAlt]), font7, font8);
                    }
                }
            }
        }

        /// <summary>
        /// Chooses one of three captions: both values give the combined caption with the two joined
        /// by DateSeparator, only the first gives the created caption, and only the second gives
        /// the updated caption. If both are empty, nothing is added.
        /// </summary>
        private void AddDates(string aCreateDate, string aUpdateDate, Font aContrastFont, Font ainformativeFont)
        {
            if (!string.IsNullOrEmpty(aCreateDate) && !string.IsNullOrEmpty(aUpdateDate))
            {
                this.PreviewList.Items.Add(new DisplayItem());
                this.AddItem(new DisplayItem(StringTable.CreatedUpdatedCaption(), Color.Gray, aContrastFont));
                this.AddItem(new DisplayItem(aCreateDate + StringTable.DateSeparator() + aUpdateDate, Color.Black, ainformativeFont));
            }
            else if (!string.IsNullOrEmpty(aCreateDate))
            {
                this.PreviewList.Items.Add(new DisplayItem());
                this.AddItem(new DisplayItem(StringTable.CreatedCaption(), Color.Gray, aContrastFont));
                this.AddItem(new DisplayItem(aCreateDate, Color.Black, ainformativeFont));
            }
            else if (!string.IsNullOrEmpty(aUpdateDate))
            {
                this.PreviewList.Items.Add(new DisplayItem());
                this.AddItem(new DisplayItem(StringTable.UpdatedCaption(), Color.Gray, aContrastFont));
                this.AddItem(new DisplayItem(aUpdateDate, Color.Black, ainformativeFont));
            }
        }

        private void AddItem(DisplayItem Item)
        {
            this.PreviewList.Items.Add(Item);
        }

        /// <summary>
        /// Selects the search box on the first paint where it is not already selected. Because the
        /// flag clears only after that Select, a box that starts out selected leaves the flag set
        /// for a later paint.
        /// </summary>
        private void ContentToolbar_Paint(object sender, PaintEventArgs e)
        {
            if (this.isSearchActivationPending && !this.searchBox.Selected)
            {
                this.searchBox.Select();
                this.isSearchActivationPending = false;
            }
        }

        private void CreateLink_Click(object sender, EventArgs e)
        {
            this.Children.Path(StringTable.PathCreateNew());
        }

        /// <summary>
        /// Callers pass a boxed true as sender to force a search: OkButton_Click and
        /// SearchIcon_MouseUp do this, and the forced path skips the text comparison and leaves
        /// strExpressSeachText unchanged. Real text events go through the comparison.
        /// </summary>
        private void SearchText_TextChanged(object sender, EventArgs e)
        {
            if ((this.CurrentPresenter.PrimaryView() == RecordState.Deleted) && string.IsNullOrEmpty(this.searchBox.VirtualTextBox.Text))
            {
                PlaceholderHelper.SetButtonText(this.OkButton);
            }
            if ((sender is bool) && Conversions.ToBoolean(sender))
            {
                this.Children.Path(StringTable.PathSelect());
                this.RefreshPreview();
                return;
            }
            // Spaces are replaced by WordSeparator on both sides before a binary comparison, so a
            // text that differs only by swapping spaces for that separator counts as unchanged and
            // starts no search.
            if (Operators.CompareString(this.strExpressSeachText.Replace(StringTable.Space(), StringTable.WordSeparator()), this.searchBox.VirtualTextBox.Text.Replace(StringTable.Space(), StringTable.WordSeparator()), false) != 0)
            {
                // A search runs when real text is present, or when the placeholder shows while the
                // grid is empty outside the Deleted view.
                if (!this.searchBox.IsShowingPlaceholder() || ((this.resultGrid.Grid.DataRows.Count == 0) && (this.CurrentPresenter.PrimaryView() != RecordState.Deleted)))
                {
                    // The help label is hidden only if the grid already has a visible row, which
                    // is checked before the new search runs.
                    if (this.resultGrid.Grid.DataRows.Cast<Xceed.Grid.Row>().Any<Xceed.Grid.Row>(l => l.Visible))
                    {
                        this.HideHelpLabel();
                    }
                    this.strExpressSeachText = this.searchBox.VirtualTextBox.Text;
                    this.Children.Path(StringTable.PathSelect());
                    this.RefreshPreview();
                }
            }
        }

        private void OnSearchSelectionChanged()
        {
            this.Children.Path(StringTable.PathSelect());
        }

        /// <summary>
        /// With the search box focused, Enter or a click forces a search and also shows the help
        /// label for a Deleted source with empty text. Otherwise the button caption decides: if it
        /// equals the create caption, a new record is requested; any other caption selects the
        /// current row.
        /// </summary>
        private void OkButton_Click(object sender, EventArgs e)
        {
            if (this.searchBox.Focused)
            {
                if (string.IsNullOrEmpty(this.searchBox.VirtualTextBox.Text) || this.searchBox.IsShowingPlaceholder())
                {
                    if (this.CurrentPresenter.Source2.Mode == RecordState.Deleted)
                    {
                        this.ShowHelpLabel();
                    }
                }
                this.SearchText_TextChanged(true, null);
                return;
            }
            if (Operators.CompareString(this.OkButton.Text, StringTable.CreateButtonText(), false) == 0)
            {
                this.Children.Path(StringTable.PathCreateNew());
                return;
            }
            this.Children.Path(StringTable.PathSelectCurrent());
        }

        private void SearchIcon_MouseDown(object sender, EventArgs e)
        {
            this.SearchIcon.Image = ImageResources.LoadIcon(StringTable.SearchIconPressedImage());
        }

        /// <summary>
        /// Releasing the icon restores the normal image and forces a search with the current text.
        /// </summary>
        private void SearchIcon_MouseUp(object sender, EventArgs e)
        {
            this.SearchIcon.Image = ImageResources.LoadIcon(StringTable.SearchIconImage());
            this.SearchText_TextChanged(true, null);
        }

        /// <summary>
        /// Runs before child controls because KeyPreview is on. Escape closes the form, and a plain
        /// Insert without Shift or Ctrl requests a new record. Up and Down move focus to the grid
        /// without marking the key handled. Any other key returns focus to the search box with the
        /// caret moved past the end, so typing anywhere goes into the search.
        /// </summary>
        private void SearchForm_KeyDown(object sender, KeyEventArgs e)
        {
            switch (e.KeyCode)
            {
                case Keys.Escape:
                    base.Close();
                    return;

                case Keys.Insert:
                    if (!e.Shift && !e.Control)
                    {
                        this.Children.Path(StringTable.PathCreateNew());
                        e.Handled = true;
                        return;
                    }
                    break;

                case Keys.Up:
                case Keys.Down:
                    if (!this.resultGrid.Focused)
                    {
                        this.resultGrid.Focus();
                        return;
                    }
                    break;

                default:
                    if (!this.searchBox.Focused)
                    {
                        this.searchBox.Select();
                        this.searchBox.VirtualTextBox.SelectionStart = 0x7fffffff;
                    }
                    break;
            }
        }

        /// <summary>
        /// Marshals UpdateIndicator onto the UI thread through a synchronous Invoke, and only if
        /// the source is not required and the window handle exists. An ObjectDisposedException from
        /// a form disposed in between is ignored.
        /// </summary>
        public void ShowIndicator()
        {
            if (!this.CurrentPresenter.Source2.IsRequired && base.IsHandleCreated)
            {
                try
                {
                    base.Invoke(new MethodInvoker(() => this.UpdateIndicator()));
                }
                catch (ObjectDisposedException)
                {
                }
            }
        }

        /// <summary>
        /// A presenter that is not suppressed gets the yellow indicator. Otherwise a lime-green
        /// ellipse filling the picture is drawn once and the state becomes Offline, unless the form
        /// is closing.
        /// </summary>
        private void UpdateIndicator()
        {
            if (!this.CurrentPresenter.Source2.IsRequired)
            {
                if (!this.CurrentPresenter.IsSuppressed)
                {
                    this.ShowIndicatorYellow();
                    return;
                }
                if ((this.indicatorState != SearchState.Offline) && !this.isClosing && !this.CurrentPresenter.Source2.IsRequired)
                {
                    this.IndicatorPicture.Image = new Bitmap(this.IndicatorPicture.ClientSize.Width, this.IndicatorPicture.ClientSize.Height);
                    Graphics graphics = Graphics.FromImage(this.IndicatorPicture.Image);
                    graphics.PixelOffsetMode = PixelOffsetMode.HighQuality;
                    graphics.FillEllipse(new SolidBrush(Color.LimeGreen), 0, 0, this.IndicatorPicture.ClientSize.Width, this.IndicatorPicture.ClientSize.Height);
                    this.indicatorState = SearchState.Offline;
                }
            }
        }

        /// <summary>
        /// Same guards as ShowIndicator, but here a disposal during Invoke is logged at debug level
        /// instead of being ignored silently.
        /// </summary>
        public void ShowIndicatorYellow()
        {
            if (!this.CurrentPresenter.Source2.IsRequired && base.IsHandleCreated)
            {
                try
                {
                    base.Invoke(new MethodInvoker(() => this.DrawYellowIndicator()));
                }
                catch (ObjectDisposedException exception)
                {
                    this.log.Debug(exception);
                }
            }
        }

        /// <summary>
        /// Draws a yellow ellipse the size of the picture's client area and records Busy, so a
        /// second call while Busy draws nothing.
        /// </summary>
        private void DrawYellowIndicator()
        {
            if (!this.isClosing && !this.CurrentPresenter.Source2.IsRequired && (this.indicatorState != SearchState.Busy))
            {
                this.IndicatorPicture.Image = new Bitmap(this.IndicatorPicture.ClientSize.Width, this.IndicatorPicture.ClientSize.Height);
                Graphics graphics = Graphics.FromImage(this.IndicatorPicture.Image);
                graphics.PixelOffsetMode = PixelOffsetMode.HighQuality;
                graphics.FillEllipse(new SolidBrush(Color.Yellow), 0, 0, this.IndicatorPicture.ClientSize.Width, this.IndicatorPicture.ClientSize.Height);
                this.indicatorState = SearchState.Busy;
            }
        }

        /// <summary>
        /// Sets the found-data image directly rather than through Invoke and records Online. Any
        /// exception is logged at debug level and swallowed.
        /// </summary>
        public void ShowIndicatorGreen()
        {
            try
            {
                if (this.CurrentPresenter.Source2.IsRequired)
                {
                    return;
                }
                if (this.indicatorState != SearchState.Online)
                {
                    this.IndicatorPicture.Image = ImageResources.LoadIcon(StringTable.DataFoundImage());
                    this.indicatorState = SearchState.Online;
                }
            }
            catch (Exception exception)
            {
                this.log.Debug(exception);
            }
        }

        /// <summary>
        /// Runs through Invoke. For a Deleted source with an empty search box it shows the create
        /// hint. Otherwise it shows the grey nothing-found hint and, when the primary view is
        /// Deleted, relabels OK with the create caption so the next click creates.
        /// </summary>
        public void ShowHelpLabel()
        {
            try
            {
                if (this.CurrentPresenter.Source2.IsRequired)
                {
                    return;
                }
                base.Invoke(new MethodInvoker(() =>
                {
                    if ((this.CurrentPresenter.Source2.Mode == RecordState.Deleted) && string.IsNullOrEmpty(this.searchBox.VirtualTextBox.Text))
                    {
                        PlaceholderHelper.SetCreateHint(this.HelpLabel);
                        this.HelpLabel.Visible = true;
                        return;
                    }
                    this.HelpLabel.Text = StringTable.NothingFoundHint();
                    this.HelpLabel.ForeColor = Color.Gray;
                    this.HelpLabel.Visible = true;
                    if (this.CurrentPresenter.PrimaryView() == RecordState.Deleted)
                    {
                        PlaceholderHelper.SetButtonText(this.OkButton);
                    }
                }));
            }
            catch (ObjectDisposedException exception)
            {
                this.log.Debug(exception);
            }
        }

        public void HideHelpLabel()
        {
            this.HelpLabel.Visible = false;
        }

        /// <summary>
        /// Reads the item's colour, text and font through late binding, using member names taken
        /// from StringTable. A null colour becomes the default Color. The background is drawn only
        /// if selection is enabled, and the designer sets SelectionMode to None.
        /// </summary>
        private void PreviewList_DrawItem(object sender, DrawItemEventArgs e)
        {
            if (e.Index >= 0)
            {
                if (this.PreviewList.SelectionMode != SelectionMode.None)
                {
                    e.DrawBackground();
                }
                e.DrawFocusRectangle();
                object colorValue = NewLateBinding.LateGet(this.PreviewList.Items[e.Index], null, StringTable.ColorMemberName(), new object[0], null, null, null);
                Color color = (colorValue == null) ? default(Color) : (Color) colorValue;
                SolidBrush brush = new SolidBrush(color);
                e.Graphics.DrawString(Conversions.ToString(NewLateBinding.LateGet(this.PreviewList.Items[e.Index], null, StringTable.TextMemberName(), new object[0], null, null, null)), (Font) NewLateBinding.LateGet(this.PreviewList.Items[e.Index], null, StringTable.FontMemberName(), new object[0], null, null, null), brush, e.Bounds);
                // Consumes the flag set in MeasureItem: the list grows by one pixel and the flag
                // is cleared, so this happens once per single-item measurement.
                if (this.isExpressSearchRowsClear)
                {
                    ListBox box = this.PreviewList;
                    checked
                    {
                        box.Height++;
                    }
                    this.isExpressSearchRowsClear = false;
                }
            }
        }

        /// <summary>
        /// Each item's height is its text measured at the list's width, so long text wraps into a
        /// taller row; a measured height of 17.6 rounds to 18. A list holding only one item sets
        /// the flag that DrawItem uses to grow the list.
        /// </summary>
        private void PreviewList_MeasureItem(object sender, MeasureItemEventArgs e)
        {
            if (e.Index >= 0)
            {
                e.ItemHeight = checked((int) Math.Round((double) e.Graphics.MeasureString(Conversions.ToString(NewLateBinding.LateGet(this.PreviewList.Items[e.Index], null, StringTable.TextMemberName(), new object[0], null, null, null)), (Font) NewLateBinding.LateGet(this.PreviewList.Items[e.Index], null, StringTable.FontMemberName(), new object[0], null, null, null), this.PreviewList.Width).Height));
                if ((e.Index == 0) && (this.PreviewList.Items.Count == 1))
                {
                    this.isExpressSearchRowsClear = true;
                }
            }
        }

        /// <summary>
        /// Uses the same width formula as InitializeSearchBox, so the search box stays sized to
        /// reach the icon after the form is resized.
        /// </summary>
        private void SearchForm_Resize(object sender, EventArgs e)
        {
            this.searchBox.SetTotalWidth(checked(this.searchBox.Width + this.searchBox.DropButton.Bounds.Width + (this.SearchIcon.Location.X - this.searchBox.Width)));
        }

        /// <summary>
        /// Order matters: the release command and the handler removals come before isClosing is
        /// set, and the exit command comes last, so indicator calls made during exit draw nothing.
        /// </summary>
        private void SearchForm_FormClosing(object sender, FormClosingEventArgs e)
        {
            this.IsLoading = true;
            this.Children.Path(StringTable.PathRelease());
            this.searchBox.RemoveSelectionHandler(new PlaceholderTextTool.SelectionChangedHandler(this.OnSearchSelectionChanged));
            this.resultGrid.Grid.SelectedRowsChanged -= new EventHandler(this.Grid_SelectedRowsChanged);
            this.MainSplitter.Panel2.Click -= new EventHandler(this.Panel2_Click);
            this.isClosing = true;
            this.Children.Path(StringTable.PathExit());
        }

        /// <summary>
        /// Places the create link so its right edge sits the OK button's left margin away from the
        /// button. With OK at X 608, a 79-pixel link and a 20-pixel margin, the link goes to X 509.
        /// </summary>
        private void OkButton_Resize(object sender, EventArgs e)
        {
            this.CreateLink.Location = new Point(checked (checked (this.OkButton.Location.X - this.CreateLink.Size.Width) - this.OkButton.Margin.Left), this.CreateLink.Location.Y);
        }

        /// <summary>
        /// This handler and the four click handlers after it deselect the search box when the user
        /// clicks an empty area.
        /// </summary>
        private void HelpLabel_Click(object sender, EventArgs e)
        {
            this.searchBox.Selected = false;
        }

        private void PreviewList_Click(object sender, EventArgs e)
        {
            this.searchBox.Selected = false;
        }

        private void FooterPanel_Click(object sender, EventArgs e)
        {
            this.searchBox.Selected = false;
        }

        private void Panel2_Click(object sender, EventArgs e)
        {
            this.searchBox.Selected = false;
        }

        private void SearchPanel_Click(object sender, EventArgs e)
        {
            this.searchBox.Selected = false;
        }

        /// <summary>
        /// Returns the first column's value for every grid row, with an empty string for each
        /// hidden row, so the result has one entry per data row and not only one per visible row.
        /// </summary>
        public IEnumerable<string> GetVisibleFilterNames()
        {
            return this.resultGrid.Grid.DataRows.Cast<Xceed.Grid.DataRow>().Select<Xceed.Grid.DataRow, string>(delegate (Xceed.Grid.DataRow l) {
                if (l.Visible)
                {
                    return l.Cells[this.CurrentPresenter.CurrentItem.Columns[0].FieldName].Value.ToString();
                }
                return string.Empty;
            }).ToList<string>();
        }

        /// <summary>
        /// The config flag is saved only when the box is enabled and the primary view is not
        /// Deleted; the lookup dialog's read-only state follows the box on every change.
        /// </summary>
        private void AnalyticsCheckBox_CheckedChanged(object sender, EventArgs e)
        {
            if (this.AnalyticsCheckBox.Enabled && (this.CurrentPresenter.PrimaryView() != RecordState.Deleted))
            {
                AppConfig.Default.ShowWelcomeScreen = this.AnalyticsCheckBox.Checked;
            }
            this.CurrentSession.SetReadOnly(this.AnalyticsCheckBox.Checked);
        }

        /// <summary>
        /// Clicks coming from a ListBox, such as the filter list itself or the preview, leave the
        /// filter list open; any other click hides it.
        /// </summary>
        private void Control_Click(object sender, EventArgs e)
        {
            if (!(sender is ListBox))
            {
                this.FilterList.Visible = false;
            }
        }

        private void AnalyticsCheckBox_EnabledChanged(object sender, EventArgs e)
        {
            this.LeftParenLabel.Enabled = this.AnalyticsCheckBox.Enabled;
            this.RightParenLabel.Enabled = this.AnalyticsCheckBox.Enabled;
        }

        /// <summary>
        /// Shows the tooltip matching the indicator's recorded state; the Unknown state shows none.
        /// </summary>
        private void IndicatorPicture_MouseHover(object sender, EventArgs e)
        {
            switch (this.indicatorState)
            {
                case SearchState.Offline:
                    this.ToolTip1.Show(StringTable.AnalyticsOnTooltip(), this.IndicatorPicture);
                    break;

                case SearchState.Busy:
                    this.ToolTip1.Show(StringTable.NoDataTooltip(), this.IndicatorPicture);
                    break;

                case SearchState.Online:
                    this.ToolTip1.Show(StringTable.DataFoundTooltip(), this.IndicatorPicture);
                    break;
            }
        }

        public override void Reload()
        {
            this.CurrentSession.AcceptDialog();
        }

        private void FiltersLink_Resize(object sender, EventArgs e)
        {
            this.DrawFilterPanelBackground();
        }

        /// <summary>
        /// Widens the panel to the link width plus 20 and paints the triangle one pixel right of
        /// the link, vertically centred. With a 16-pixel panel and a 5-pixel triangle, Y is
        /// Math.Round(8 - 2.5), which gives 6.
        /// </summary>
        private void DrawFilterPanelBackground()
        {
            this.FilterLabelsPanel.Width = checked (this.FiltersLink.Width + 20);
            Bitmap image = new Bitmap(this.FilterLabelsPanel.Width, this.FilterLabelsPanel.Height);
            using (Graphics graphics = Graphics.FromImage(image))
            {
                graphics.Clear(this.FilterLabelsPanel.BackColor);
                graphics.DrawImage(this.TriangleImage, checked(new Point(this.FiltersLink.Width + 1, (int) Math.Round(this.FilterLabelsPanel.Height / 2.0 - this.TriangleImage.Height / 2.0))));
            }
            this.FilterLabelsPanel.BackgroundImage = image;
        }

        /// <summary>
        /// Sizes the triangle from the link's font size. At 9 pt the image is Round(7.2) + 1 = 8
        /// wide and Round(5.4) = 5 high, with points (0,0), (7,0) and (3,5), giving a
        /// downward-pointing triangle in the link colour.
        /// </summary>
        private void CreateTriangleImage()
        {
            int num = checked ((int) Math.Round((double) this.FiltersLink.Font.Size));
            int width = checked ((int) Math.Round(num * 0.8) + 1);
            int height = checked ((int) Math.Round(num * 0.6));
            this.TriangleImage = new Bitmap(width, height);
            using (Graphics graphics = Graphics.FromImage(this.TriangleImage))
            {
                Point[] points = checked(new Point[] { new Point(0, 0), new Point(this.TriangleImage.Width - 1, 0), new Point((int) Math.Round(this.TriangleImage.Width / 2.0 - 1.0), this.TriangleImage.Height) });
                graphics.FillPolygon(new SolidBrush(this.FiltersLink.ForeColor), points);
            }
        }

        /// <summary>
        /// Starts a process on the string formed by SupportMailPrefix and PacketPrefix, the same
        /// config value that was appended to the link's text.
        /// </summary>
        private void SupportLink_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            Process.Start(StringTable.SupportMailPrefix() + AppConfig.Default.PacketPrefix);
        }

        private void SiteLink_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            this.OpenLink(StringTable.SiteUrl());
        }

        private void ProfileLink_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            this.OpenLink(StringTable.ProfileUrl());
        }

        /// <summary>
        /// Wraps any shell failure in a new exception whose message names the target and keeps the
        /// original as the inner exception, then lets it propagate out of the link handler.
        /// </summary>
        private void OpenLink(string pcText)
        {
            try
            {
                ShellHelper.OpenWithShell(pcText);
            }
            catch (Exception ex)
            {
                throw new Exception(string.Format(StringTable.OpenLinkErrorFormat(), pcText), ex);
            }
        }

        /// <summary>
        /// Static helpers shared by the constructor, ShowHelpLabel and SearchText_TextChanged: one
        /// puts the grey no-results text on a label, the other gives a button the create caption
        /// that OkButton_Click checks for.
        /// </summary>
        private class PlaceholderHelper
        {
            public const string CreateNewText = "Создать новый";
            public const string CreateFromSelectedText = "Создать на основе выбранного";

            public PlaceholderHelper()
            {
            }

            public static void SetCreateHint(Label label)
            {
                label.Text = StringTable.NoResultsText();
                label.ForeColor = Color.Gray;
            }

            public static void SetButtonText(Button button)
            {
                button.Text = StringTable.CreateButtonText();
            }
        }

        /// <summary>
        /// A preview line. The parameterless constructor builds the spacer: a single space in black
        /// with the default font. PreviewList_DrawItem and PreviewList_MeasureItem read these
        /// fields through late binding.
        /// </summary>
        public class DisplayItem
        {
            public string Text;
            public Color Color;
            public Font Font;

            public DisplayItem()
            {
                this.Color = new Color();
                this.Font = new Font(StringTable.FontName(), Conversions.ToSingle(StringTable.DefaultFontSize()));
                this.Color = Color.Black;
                this.Text = StringTable.Space();
            }

            public DisplayItem(string aText, Color aColor, Font aFont)
            {
                this.Color = new Color();
                this.Text = aText;
                this.Color = aColor;
                this.Font = aFont;
            }
        }

        /// <summary>
        /// Indicator state as set by the draw methods: Unknown at start, Offline after the green
        /// ellipse, Busy after the yellow ellipse, and Online after the found-data image.
        /// </summary>
        public enum SearchState
        {
            Unknown = 0,
            Offline = 1,
            Busy = 2,
            Online = 3
        }
    }
}
