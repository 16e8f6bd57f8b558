/*
 * Hosts an options panel for a document. Apply binds the document, creates a ReportGenerator that
 * writes child items at once, and builds one control host for each child node not in mode V.A,
 * docked at the top of a scrolling panel. OnGenerate needs Apply first; it binds every host to the
 * document's sheet and shows the generator's progress dialog over the parent form.
 */
namespace App.Import
{
	using System;
	using System.Drawing;
	using System.Collections;
	using System.ComponentModel;
	using System.Windows.Forms;
	using App.Appointments;
	using App.Elements;
	using App.Resources;

	public class ReportOptionsControl:UserControl, IContextApplier
	{
		private Panel panel = null;
		private Label titleLabel = null;
		private TextBox titleBox = null;
		protected HostState state;
		protected IComNode document;
		protected IEventSource generator;
		private Container components = null;
		protected Hashtable controls;

		protected enum HostState
		{
			Empty = 0,
			Bound = 1
		}

		public ReportOptionsControl()
		{
			this.InitializeComponent();
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
				components.Dispose();

			base.Dispose(disposing);
		}

		private void InitializeComponent()
		{
			panel = new Panel();
			titleLabel = new Label();
			titleBox = new TextBox();
			SuspendLayout();
			panel.AutoScroll = true;
			panel.DockPadding.Left = 5;
			panel.DockPadding.Right = 5;
			panel.DockPadding.Top = 5;
			panel.Location = new System.Drawing.Point(0, 35);
			panel.Name = StringTable.dIB();
			panel.Size = new System.Drawing.Size(500, 8);
			panel.TabIndex = 0;
			titleLabel.Location = new System.Drawing.Point(4, 4);
			titleLabel.Name = StringTable.dIb();
			titleLabel.Size = new System.Drawing.Size(88, 16);
			titleLabel.TabIndex = 1;
			titleLabel.Text = StringTable.dIC();
			titleBox.BorderStyle = BorderStyle.None;
			titleBox.Font = new System.Drawing.Font(StringTable.lX(), 8.25f, FontStyle.Bold, GraphicsUnit.Point, ((System.Byte)(204)));
			titleBox.Location = new System.Drawing.Point(107, 4);
			titleBox.Multiline = true;
			titleBox.Name = StringTable.auo();
			titleBox.ReadOnly = true;
			titleBox.Size = new System.Drawing.Size(384, 28);
			titleBox.TabIndex = 2;
			titleBox.TabStop = false;
			titleBox.Text = StringTable.ao();
			titleBox.TextChanged += new System.EventHandler(this.OnTitleTextChanged);
			Controls.Add(titleBox);
			Controls.Add(titleLabel);
			Controls.Add(panel);
			Name = StringTable.dIc();
			Size = new System.Drawing.Size(500, 48);
			ResumeLayout(false);
		}

		public void Apply(IComNode target)
		{
			state = HostState.Bound;
			document = target;
			generator = new ReportGenerator(target, true);
			this.BuildControls();
		}

		public void OnGenerate(object sender, EventArgs e)
		{
			if (state == HostState.Bound)
			{
				foreach (object host in controls.Values)
					((IControlHost)host).Bind(document.Sheet());

				generator.ShowFor(this.ParentForm);
			}
			else
				throw new ApplicationException(StringTable.dID());
		}

		protected void BuildControls()
		{
			titleBox.Text = document.a().Trim();
			controls = new Hashtable();
			SuspendLayout();
			panel.Size = new System.Drawing.Size(panel.Size.Width, 0);
			int height = 0;

			foreach (IHierarchyNode node in document.GetChildren())
			{
				if (node.GetMode() != App.Appointments.V.A)
				{
					IControlHost host = ReportControlFactory.Instance.Resolve(node.GetName());
					UserControl control = (UserControl)host;
					controls[node] = host;

					host.Bind(node);
					host.SetControl(panel);
					host.SetDock(DockStyle.Top);

					// Height stops growing once it reaches 400: with 100-pixel controls and
					// padding 5 it goes 105, 210, 315, 420, and later controls add nothing and are
					// reached by scrolling.
					if (height < 400)
						height += control.Size.Height + this.panel.DockPadding.Top;
				}
			}

			panel.Size = new System.Drawing.Size(panel.Size.Width, height);
			// The extra 40 pixels cover the title row, since the panel sits at y 35.
			Size = new System.Drawing.Size((Size.Width + panel.DockPadding.Left + panel.DockPadding.Right), (40 + panel.Size.Height));
			ResumeLayout();
		}

		private void OnTitleTextChanged(object sender, EventArgs e)
		{			
		}
	}
}
