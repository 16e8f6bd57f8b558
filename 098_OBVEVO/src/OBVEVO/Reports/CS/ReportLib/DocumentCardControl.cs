/*
 * Shows an editor card for one document: a read-only caption with the document name and a
 * scrolling panel with one widget per non-invisible element. Bind stores the document, creates a
 * controller in editing mode and rebuilds the widgets. OnGenerate then pushes each widget's edits
 * into the document context and starts generation. Bind must come first, or OnGenerate throws.
 * Widgets are kept in a Hashtable keyed by element and are disposed when the card is rebuilt.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;

namespace OBVEVO.Reports.CS.ReportLib
{
	public class DocumentCardControl : System.Windows.Forms.UserControl, IDocumentCard
	{
		private System.Windows.Forms.Panel panel;
		private System.Windows.Forms.Label label;
		private System.Windows.Forms.TextBox caption;
		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		/// <summary>
		/// _state keeps its default of READY until Bind sets FILLING; OnGenerate checks it to
		/// refuse documents that were never bound.
		/// </summary>
		protected enum State {READY, FILLING};
		protected State _state;

		protected IDocument _document;
		protected IGenerationController _controller;

		protected Hashtable _widgets;

		public DocumentCardControl()
		{
			// This call is required by the Windows.Forms Form Designer.
			InitializeComponent();
		}

		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Component Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.panel = new System.Windows.Forms.Panel();
			this.label = new System.Windows.Forms.Label();
			this.caption = new System.Windows.Forms.TextBox();
			this.SuspendLayout();
			// 
			// panel
			// 
			this.panel.AutoScroll = true;
			this.panel.DockPadding.Left = 5;
			this.panel.DockPadding.Right = 5;
			this.panel.DockPadding.Top = 5;
			this.panel.Location = new System.Drawing.Point(0, 35);
			this.panel.Name = "panel";
			this.panel.Size = new System.Drawing.Size(500, 8);
			this.panel.TabIndex = 0;
			// 
			// label
			// 
			this.label.Location = new System.Drawing.Point(4, 4);
			this.label.Name = "label";
			this.label.Size = new System.Drawing.Size(88, 16);
			this.label.TabIndex = 1;
			this.label.Text = "Наименование:";
			// 
			// caption
			// 
			this.caption.BorderStyle = System.Windows.Forms.BorderStyle.None;
			this.caption.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.caption.Location = new System.Drawing.Point(107, 4);
			this.caption.Multiline = true;
			this.caption.Name = "caption";
			this.caption.ReadOnly = true;
			this.caption.Size = new System.Drawing.Size(384, 28);
			this.caption.TabIndex = 2;
			this.caption.TabStop = false;
			this.caption.Text = "";
			this.caption.TextChanged += new System.EventHandler(this.caption_TextChanged);
			// 
			// DocumentCardControl
			// 
			this.Controls.Add(this.caption);
			this.Controls.Add(this.label);
			this.Controls.Add(this.panel);
			this.Name = "DocumentCardControl";
			this.Size = new System.Drawing.Size(500, 48);
			this.ResumeLayout(false);

		}
		#endregion

		public void Bind(IDocument doc)
		{
			_state = State.FILLING;
			_document = doc;
			// Editing mode makes the controller evaluate the visible elements at construction, so
			// generation later evaluates only the invisible ones.
			_controller = new GenerationController(doc, true);
			this._UpdateControls();
		}

		public void OnGenerate(object sender, EventArgs e)
		{
			// Update Data
			if (_state == State.FILLING)
			{
				foreach (IElementWidget widget in _widgets.Values)
				{
					// Edits go into the shared document context before Generate, so that element
					// evaluation and the engine both see them.
					widget.ApplyChanges(_document.Context);
				}

				_controller.Generate(this.ParentForm);
			}
			else
			{
				throw new ApplicationException("Nothing to generate: document not binded to editor!");
			}
		}

		protected void _UpdateControls()
		{
			caption.Text = _document.Name.Trim();

			// _widgets is null on the first Bind, so there is nothing to dispose.
			if (_widgets != null)
			{
				foreach (IElementWidget old in _widgets.Values)
				{
					((UserControl)old).Dispose();
				}
			}
			_widgets = new Hashtable();
	
			this.SuspendLayout();
			// The panel height is reset to zero before the loop adds up the heights of the new
			// widgets.
			panel.Size = new System.Drawing.Size(panel.Size.Width, 0);

			int maxWidgetHeigth = 0;

			foreach (IElement elem in _document.GetElements())
			{
				if (elem.Kind != ElementKind.INVISIBLE)
				{
					// The widget type is looked up by element name in the WidgetFactory registry.
					// The instance must be a UserControl for the cast here and for Dispose on the
					// next rebuild.
					IElementWidget widget = WidgetFactory.TheInstance.Produce(elem.Name);
					UserControl control= (UserControl)widget;		// widget can't be abstract!
					_widgets[elem] = widget;
					widget.Bind(elem);
					widget.Parent = this.panel;
					widget.Dock = DockStyle.Top;
					// Height is added only while the total is below 400. For example, 150 px
					// widgets with 5 px top padding give 155, 310, 465, and then it stops;
					// AutoScroll shows the rest.
					if (maxWidgetHeigth < 400)
						maxWidgetHeigth += control.Size.Height + panel.DockPadding.Top;
				}
			}
			panel.Size = new System.Drawing.Size(panel.Size.Width, maxWidgetHeigth);

			// Adds the left and right padding (10 px with the designer values) to the current
			// width; the height is 40 px for the caption row plus the panel height.
			this.Size = new System.Drawing.Size(this.Size.Width + panel.DockPadding.Left + panel.DockPadding.Right, 
											40 + panel.Size.Height);
			this.ResumeLayout();
		}

		private void caption_TextChanged(object sender, System.EventArgs e)
		{
		}
	}
}
