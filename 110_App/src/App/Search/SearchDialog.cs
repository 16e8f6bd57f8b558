/*
 * A Windows Forms dialog that shows a search text box above a grid of results and lets the user
 * pick a row. The constructor builds the controls, then creates a SearchGrid from the column
 * config and a SearchDialog2 presenter. UI events (load, closing, search, OK, the create link, the
 * Insert key) call Children.Path with a StringTable key, so the presenter carries out each action.
 * _lastSearchText suppresses repeated searches for unchanged text, and _focusPending gives the
 * search box focus once.
 */
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using App.Adapters;
using App.Resources;
using Dialogs2;
using log4net;
using Microsoft.VisualBasic.CompilerServices;
using Xceed.Grid;
using Xceed.SmartUI.Controls.ToolBar;


namespace App.Search
{
	/// <summary>
	/// Meets INodeContainer by exposing the presenter as Children and the SearchGrid as Node.
	/// </summary>
	[ComVisible(true)]
	[DesignerGenerated]
	public class SearchDialog : BaseDialog, INodeContainer
	{
		/// <summary>
		/// Holds designer-created components; Dispose releases it.
		/// </summary>
		private IContainer components;

		[AccessedThroughProperty("TopPanel")]
		private Panel _topPanel;

		[AccessedThroughProperty("BottomPanel")]
		private Panel _bottomPanel;

		[AccessedThroughProperty("CreateLink")]
		private LinkLabel _createLink;

		[AccessedThroughProperty("OkButton")]
		private Button _okButton;

		[AccessedThroughProperty("MiddlePanel")]
		private Panel _middlePanel;

		[AccessedThroughProperty("ContentGrid")]
		private GridView _contentGrid;

		[AccessedThroughProperty("SearchPanel")]
		private Panel _searchPanel;

		[AccessedThroughProperty("SearchButton")]
		private PictureBox _searchButton;

		[AccessedThroughProperty("Toolbar")]
		private SmartToolBar _toolbar;

		/// <summary>
		/// Set in the constructor; the Children setter casts, so assigning any other IPathResolver
		/// type throws InvalidCastException.
		/// </summary>
		private SearchDialog2 _presenter;

		/// <summary>
		/// One object serves as Node, TypedNavigator and State; the Node setter casts the same way
		/// as Children.
		/// </summary>
		private SearchGrid _navigator;

		private PlaceholderTextTool _searchBox;

		private const string SearchHint = "Поиск по списку";

		private readonly Color _placeholderColor;

		private ILog _log;

		/// <summary>
		/// Search text that last triggered a search. It starts empty, so the first typed text that
		/// differs from it runs a search.
		/// </summary>
		private string _lastSearchText;

		/// <summary>
		/// Stays true until a toolbar paint finds the search box unselected and selects it.
		/// </summary>
		private bool _focusPending;

		[DebuggerNonUserCode]
		protected override void Dispose(bool disposing)
		{
			// The finally block runs base.Dispose even if components.Dispose throws.
			try
			{
				if (disposing && components != null)
				{
					components.Dispose();
				}
			}
			finally
			{
				base.Dispose(disposing);
			}
		}

		/// <summary>
		/// Controls are assigned through the properties, so the property setters attach the event
		/// handlers while the form is built.
		/// </summary>
		[DebuggerStepThrough]
		private void InitializeComponent()
		{
			components = new Container();
			TopPanel = new Panel();
			SearchPanel = new Panel();
			SearchButton = new PictureBox();
			Toolbar = new SmartToolBar(components);
			BottomPanel = new Panel();
			CreateLink = new LinkLabel();
			OkButton = new Button();
			MiddlePanel = new Panel();
			ContentGrid = new GridView();
			TopPanel.SuspendLayout();
			SearchPanel.SuspendLayout();
			((ISupportInitialize)SearchButton).BeginInit();
			((ISupportInitialize)Toolbar).BeginInit();
			BottomPanel.SuspendLayout();
			MiddlePanel.SuspendLayout();
			SuspendLayout();
			TopPanel.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
			TopPanel.BackColor = SystemColors.Control;
			TopPanel.Controls.Add(SearchPanel);
			TopPanel.ForeColor = SystemColors.Control;
			TopPanel.Location = new Point(0, 0);
			TopPanel.Name = "pnlTopBase";
			TopPanel.Size = new Size(540, 70);
			TopPanel.TabIndex = 8;
			SearchPanel.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
			SearchPanel.BackColor = Color.White;
			SearchPanel.BorderStyle = BorderStyle.FixedSingle;
			SearchPanel.Controls.Add(SearchButton);
			SearchPanel.Controls.Add(Toolbar);
			SearchPanel.Location = new Point(18, 18);
			SearchPanel.Margin = new Padding(18);
			SearchPanel.Name = "pnlSearch";
			SearchPanel.Size = new Size(504, 34);
			SearchPanel.TabIndex = 6;
			SearchButton.AccessibleRole = AccessibleRole.None;
			SearchButton.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
			SearchButton.BackColor = Color.Transparent;
			SearchButton.Location = new Point(429, -1);
			SearchButton.Name = "pbButtonSearch";
			SearchButton.Size = new Size(82, 33);
			SearchButton.SizeMode = PictureBoxSizeMode.CenterImage;
			SearchButton.TabIndex = 1;
			SearchButton.TabStop = false;
			Toolbar.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
			Toolbar.BackColor = Color.White;
			Toolbar.Dock = DockStyle.None;
			Toolbar.Font = new Font("Tahoma", 12f, FontStyle.Regular, GraphicsUnit.Point, 204);
			Toolbar.Location = new Point(0, 0);
			Toolbar.Name = "ContentViewToolbar";
			Toolbar.Size = new Size(502, 26);
			Toolbar.TabIndex = 0;
			Toolbar.TabStop = true;
			Toolbar.Text = "ContentViewToolbar";
			BottomPanel.BackColor = SystemColors.Control;
			BottomPanel.Controls.Add(CreateLink);
			BottomPanel.Controls.Add(OkButton);
			BottomPanel.Dock = DockStyle.Bottom;
			BottomPanel.Location = new Point(0, 415);
			BottomPanel.Name = "pnlBottomBase";
			BottomPanel.Size = new Size(539, 46);
			BottomPanel.TabIndex = 9;
			CreateLink.Anchor = AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
			CreateLink.AutoSize = true;
			CreateLink.Font = new Font("Tahoma", 11.25f, FontStyle.Regular, GraphicsUnit.Point, 204);
			CreateLink.LinkColor = Color.Blue;
			CreateLink.Location = new Point(330, 14);
			CreateLink.Name = "lnkCreate";
			CreateLink.Size = new Size(79, 18);
			CreateLink.TabIndex = 13;
			CreateLink.TabStop = true;
			CreateLink.Text = "+ создание";
			OkButton.Anchor = AnchorStyles.Top | AnchorStyles.Right;
			OkButton.AutoSize = true;
			OkButton.FlatStyle = FlatStyle.System;
			OkButton.Font = new Font("Tahoma", 9.75f, FontStyle.Regular, GraphicsUnit.Point, 204);
			OkButton.Location = new Point(432, 8);
			OkButton.Margin = new Padding(20, 3, 20, 3);
			OkButton.Name = "btnOk";
			OkButton.Size = new Size(90, 32);
			OkButton.TabIndex = 10;
			OkButton.Text = "Выбрать";
			MiddlePanel.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
			MiddlePanel.BackColor = SystemColors.Control;
			MiddlePanel.Controls.Add(ContentGrid);
			MiddlePanel.Location = new Point(0, 72);
			MiddlePanel.Name = "pnlMiddleBase";
			MiddlePanel.Size = new Size(540, 343);
			MiddlePanel.TabIndex = 10;
			ContentGrid.BackColor = SystemColors.Control;
			ContentGrid.Dock = DockStyle.Fill;
			ContentGrid.Font = new Font("Tahoma", 12f, FontStyle.Regular, GraphicsUnit.Point, 204);
			ContentGrid.ForeColor = SystemColors.Control;
			ContentGrid.Location = new Point(0, 0);
			ContentGrid.Name = "ContentViewGrid";
			ContentGrid.Size = new Size(540, 343);
			ContentGrid.TabIndex = 4;
			AcceptButton = OkButton;
			AutoScaleDimensions = new SizeF(6f, 13f);
			AutoScaleMode = AutoScaleMode.Font;
			BackColor = Color.LightGray;
			ClientSize = new Size(539, 461);
			Controls.Add(MiddlePanel);
			Controls.Add(BottomPanel);
			Controls.Add(TopPanel);
			KeyPreview = true;
			MinimizeBox = false;
			MinimumSize = new Size(555, 500);
			Name = "OfferProcess";
			ShowIcon = false;
			ShowInTaskbar = false;
			StartPosition = FormStartPosition.CenterParent;
			Text = "Выбор соискателя из списка";
			TopPanel.ResumeLayout(performLayout: false);
			SearchPanel.ResumeLayout(performLayout: false);
			((ISupportInitialize)SearchButton).EndInit();
			((ISupportInitialize)Toolbar).EndInit();
			BottomPanel.ResumeLayout(performLayout: false);
			BottomPanel.PerformLayout();
			MiddlePanel.ResumeLayout(performLayout: false);
			ResumeLayout(performLayout: false);
		}

		internal virtual Panel TopPanel
		{
			get
			{
				return _topPanel;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				_topPanel = value;
			}
		}

		internal virtual Panel BottomPanel
		{
			get
			{
				return _bottomPanel;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				_bottomPanel = value;
			}
		}

		internal virtual LinkLabel CreateLink
		{
			get
			{
				return _createLink;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				// The old control's handler is removed before the new one is attached, so
				// replacing the control never leaves a stale or doubled subscription.
				EventHandler value2 = lnkCreate_Click;
				LinkLabel linkLabel = _createLink;
				if (linkLabel != null)
				{
					linkLabel.Click -= value2;
				}
				_createLink = value;
				linkLabel = _createLink;
				if (linkLabel != null)
				{
					linkLabel.Click += value2;
				}
			}
		}

		internal virtual Button OkButton
		{
			get
			{
				return _okButton;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				EventHandler value2 = btnOk_Click;
				Button button = _okButton;
				if (button != null)
				{
					button.Click -= value2;
				}
				_okButton = value;
				button = _okButton;
				if (button != null)
				{
					button.Click += value2;
				}
			}
		}

		internal virtual Panel MiddlePanel
		{
			get
			{
				return _middlePanel;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				_middlePanel = value;
			}
		}

		internal virtual GridView ContentGrid
		{
			get
			{
				return _contentGrid;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				_contentGrid = value;
			}
		}

		internal virtual Panel SearchPanel
		{
			get
			{
				return _searchPanel;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				_searchPanel = value;
			}
		}

		internal virtual PictureBox SearchButton
		{
			get
			{
				return _searchButton;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				// Press shows the pressed icon; release restores it and forces a search.
				MouseEventHandler value2 = pbButtonSearch_MouseDown;
				MouseEventHandler value3 = pbButtonSearch_MouseUp;
				PictureBox pictureBox = _searchButton;
				if (pictureBox != null)
				{
					pictureBox.MouseDown -= value2;
					pictureBox.MouseUp -= value3;
				}
				_searchButton = value;
				pictureBox = _searchButton;
				if (pictureBox != null)
				{
					pictureBox.MouseDown += value2;
					pictureBox.MouseUp += value3;
				}
			}
		}

		internal virtual SmartToolBar Toolbar
		{
			get
			{
				return _toolbar;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				// Toolbar resizes re-fit the search box, and paints handle the one-time focus.
				EventHandler value2 = ContentViewToolbar_Resize;
				PaintEventHandler value3 = ContentViewToolbar_Paint;
				SmartToolBar smartToolBar = _toolbar;
				if (smartToolBar != null)
				{
					smartToolBar.Resize -= value2;
					smartToolBar.Paint -= value3;
				}
				_toolbar = value;
				smartToolBar = _toolbar;
				if (smartToolBar != null)
				{
					smartToolBar.Resize += value2;
					smartToolBar.Paint += value3;
				}
			}
		}

		public PlaceholderTextTool SearchBox
		{
			get
			{
				return _searchBox;
			}
			set
			{
				_searchBox = value;
			}
		}

		public IPathResolver Children
		{
			get
			{
				return _presenter;
			}
			set
			{
				_presenter = (SearchDialog2)value;
			}
		}

		public IDataTableSource Node
		{
			get
			{
				return _navigator;
			}
			set
			{
				_navigator = (SearchGrid)value;
			}
		}

		public SearchGrid TypedNavigator
		{
			get
			{
				return _navigator;
			}
		}

		public override IRowSource State
		{
			get
			{
				return _navigator;
			}
		}

		public SearchDialog2 Presenter
		{
			get
			{
				return _presenter;
			}
		}

		/// <summary>
		/// Order matters here. SearchBox must exist before the toolbar takes it, and
		/// InitializeComponent must create Toolbar and SearchButton before the box is added and
		/// InitializeForm reads their sizes.
		/// </summary>
		public SearchDialog(ColumnSpec immConfig)
		{
			base.Load += OfferProcess_Load;
			base.FormClosing += OfferProcess_FormClosing;
			Resize += OfferProcess_Resize;
			KeyDown += OfferProcess_KeyDown;
			_placeholderColor = Color.Gray;
			_log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);
			_lastSearchText = string.Empty;
			_focusPending = true;
			// Both license keys are set before InitializeComponent creates any grid or toolbar
			// control.
			global::Xceed.Grid.Licenser.LicenseKey = "<XCEED_GRID_LICENSE_KEY>";
			global::Xceed.SmartUI.Licenser.LicenseKey = "<XCEED_SMARTUI_LICENSE_KEY>";
			SearchBox = new PlaceholderTextTool();
			InitializeComponent();
			_navigator = new SearchGrid(this, immConfig);
			_presenter = new SearchDialog2(this);
			Toolbar.Items.Add(SearchBox);
			InitializeForm();
		}

		private void InitializeForm()
		{
			checked
			{
				// SearchBox.Width cancels out, so the width is SearchButton.X plus the drop-button
				// width. For example, X=429 with a 20-pixel button gives 449. The checked block
				// throws on overflow.
				SearchBox.SetTotalWidth(SearchBox.Width + SearchBox.DropButton.Bounds.Width + (SearchButton.Location.X - SearchBox.Width));
				SearchBox.SetPlaceholder(StringTable.djG(), _placeholderColor);
				ContentGrid.Grid.ScrollBars = GridScrollBars.Vertical;
				ContentGrid.Grid.FixedHeaderRows.Clear();
				// The create link appears only when the navigator has filtering enabled.
				CreateLink.Visible = TypedNavigator.IsFilterEnabled;
				base.Text = TypedNavigator.Options.A;
				SearchBox.DropButton.Visible = false;
				SearchButton.Image = ImageResources.LoadIcon("go.png");
				SearchBox.VirtualTextBox.BackColor = Color.White;
				SearchBox.VirtualTextBox.ForeColor = Color.White;
			}
		}

		/// <summary>
		/// Internal callers pass true as the sender to force a search. The real TextChanged event
		/// passes the text box, which is not a bool, so typed text goes through the else branch.
		/// That branch searches only when the text differs from the last search (case-sensitive)
		/// and either no placeholder is shown or the grid is empty. Typing "a" after "" searches
		/// and stores "a"; a forced search leaves _lastSearchText unchanged.
		/// </summary>
		private void VirtualTextBox_TextChanged(object nonUserInvoked, EventArgs e)
		{
			if (nonUserInvoked is bool && Conversions.ToBoolean(nonUserInvoked))
			{
				Children.Path(StringTable.cAj());
			}
			else if (Operators.CompareString(_lastSearchText, SearchBox.VirtualTextBox.Text, TextCompare: false) != 0 && (!SearchBox.IsShowingPlaceholder() || ContentGrid.Grid.DataRows.Count == 0))
			{
				_lastSearchText = SearchBox.VirtualTextBox.Text;
				Children.Path(StringTable.cAj());
			}
		}

		public override void Reload()
		{
			Presenter.CompleteSearch();
		}

		/// <summary>
		/// The text handler is attached on Load, so only text changes after the form loads reach
		/// it.
		/// </summary>
		private void OfferProcess_Load(object sender, EventArgs e)
		{
			SearchBox.VirtualTextBox.TextChanged += VirtualTextBox_TextChanged;
			Children.Path(StringTable.djH());
		}

		/// <summary>
		/// The closing command is sent first, then the handler is detached so later text changes do
		/// nothing.
		/// </summary>
		private void OfferProcess_FormClosing(object sender, FormClosingEventArgs e)
		{
			Children.Path(StringTable.djh());
			SearchBox.VirtualTextBox.TextChanged -= VirtualTextBox_TextChanged;
		}

		private void pbButtonSearch_MouseDown(object sender, MouseEventArgs e)
		{
			SearchButton.Image = ImageResources.LoadIcon("go-pressed.png");
		}

		private void pbButtonSearch_MouseUp(object sender, MouseEventArgs e)
		{
			SearchButton.Image = ImageResources.LoadIcon("go.png");
			VirtualTextBox_TextChanged(true, null);
		}

		private void OfferProcess_Resize(object sender, EventArgs e)
		{
			checked
			{
				SearchBox.SetTotalWidth(SearchBox.Width + SearchBox.DropButton.Bounds.Width + (SearchButton.Location.X - SearchBox.Width));
			}
		}

		/// <summary>
		/// Fits the box to the toolbar, leaving 5 pixels; a 502-pixel toolbar gives 497.
		/// </summary>
		private void ContentViewToolbar_Resize(object sender, EventArgs e)
		{
			checked
			{
				SearchBox.SetTotalWidth(Toolbar.Width - 5);
			}
		}

		/// <summary>
		/// If the box is already selected, the flag stays set and a later paint checks again.
		/// </summary>
		private void ContentViewToolbar_Paint(object sender, PaintEventArgs e)
		{
			if (_focusPending && !SearchBox.Selected)
			{
				SearchBox.Select();
				_focusPending = false;
			}
		}

		private void lnkCreate_Click(object sender, EventArgs e)
		{
			Children.Path(StringTable.dji());
		}

		/// <summary>
		/// OK is also the AcceptButton, so Enter in the search box runs a forced search instead of
		/// confirming the selection.
		/// </summary>
		private void btnOk_Click(object sender, EventArgs e)
		{
			if (SearchBox.Focused)
			{
				VirtualTextBox_TextChanged(true, null);
			}
			else
			{
				Children.Path(StringTable.Bnm());
			}
		}

		/// <summary>
		/// KeyPreview is on, so this runs before the focused control sees the key.
		/// </summary>
		private void OfferProcess_KeyDown(object sender, KeyEventArgs e)
		{
			switch (e.KeyCode)
			{
			case Keys.Escape:
				Close();
				break;
			case Keys.Up:
			case Keys.Down:
				if (!ContentGrid.Focused)
				{
					ContentGrid.Focus();
				}
				break;
			// Insert alone sends the same command as the create link; Shift or Ctrl combinations
			// pass through.
			case Keys.Insert:
				if (!e.Shift && !e.Control)
				{
					Children.Path(StringTable.dji());
					e.Handled = true;
				}
				break;
			// Any other key moves focus back to the search box so typing continues there.
			default:
				if (!SearchBox.Focused)
				{
					SearchBox.Select();
					SearchBox.VirtualTextBox.SelectionStart = int.MaxValue;
				}
				break;
			}
		}
	}
}
