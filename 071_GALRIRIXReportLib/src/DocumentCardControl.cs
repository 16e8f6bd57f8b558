using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace GALRIRIX.ReportLib
{
	/// <summary>
	/// Implementation of IDocumentCard
	/// </summary>
	public class DocumentCardControl : System.Windows.Forms.UserControl, IDocumentCard
	{
		/// <summary>
		/// Enum implementing controller state
		/// </summary>
		protected enum State {READY = 0, FILLING = 1};
		/// <summary>
		/// Individual control state variable
		/// </summary>
		protected State _state = State.READY;
		/// <summary>
		/// Current document reference
		/// </summary>
		protected IDocument _document = null;
		/// <summary>
		/// Generation controller reference for current document
		/// </summary>
		protected IGenerationController _controller = null;
		/// <summary>
		/// Hashtable for storing elements widgets bound to each document's element
		/// </summary>
		protected Hashtable _widgets;
		/// <summary>
		/// special panel for storing parameters widgets
		/// </summary>
		private System.Windows.Forms.Panel panel;
		/// <summary>
		/// Form label
		/// </summary>
		private System.Windows.Forms.Label label;
		/// <summary>
		/// Document name widget (editbox)
		/// </summary>
		private System.Windows.Forms.TextBox caption;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		/// <summary>
		/// Default constructor
		/// </summary>
		public DocumentCardControl()
		{
			InitializeComponent();
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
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
			panel = new Panel();
			label = new Label();
			caption = new TextBox();
			this.SuspendLayout();
			panel.AutoScroll = true;
			panel.DockPadding.Left = 5;
			panel.DockPadding.Right = 5;
			panel.DockPadding.Top = 5;
			panel.Location = new System.Drawing.Point(0, 35);
			panel.Name = "panel";
			panel.Size = new System.Drawing.Size(500, 8);
			panel.TabIndex = 0;
			label.Location = new System.Drawing.Point(4, 4);
			label.Name = "label";
			label.Size = new System.Drawing.Size(88, 16);
			label.TabIndex = 1;
			label.Text = "Наименование:";
			caption.BorderStyle = BorderStyle.None;
			caption.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25f, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			caption.Location = new System.Drawing.Point(107, 4);
			caption.Multiline = true;
			caption.Name = "caption";
			caption.ReadOnly = true;
			caption.Size = new System.Drawing.Size(384, 28);
			caption.TabIndex = 2;
			caption.TabStop = false;
			caption.Text = "";
			caption.TextChanged += new EventHandler(caption_TextChanged);
			this.Controls.Add(this.caption);
			this.Controls.Add(this.label);
			this.Controls.Add(this.panel);
			this.Name = "DocumentCardControl";
			this.Size = new System.Drawing.Size(500, 48);
			this.ResumeLayout(false);
		}
		#endregion
		/// <summary>
		/// Implementation of IDocumentCard
		/// </summary>
		public void Bind(IDocument doc)
		{
			_state = State.FILLING;
			_document = doc;
			// An editing controller evaluates visible elements at once, so widgets bind to
			// evaluated values.
			_controller = new GenerationController(doc, true);
			_UpdateControls();
		}
		/// <summary>
		/// Implementation of IDocumentCard
		/// </summary>
		public void OnGenerate(object sender, EventArgs e)
		{
			if (_state == State.FILLING)
			{
				// Widget edits are written into the document context before generation; ParentForm
				// owns the progress dialog.
				foreach (IElementWidget widget in _widgets.Values) 
				{
					widget.ApplyChanges(_document.Context);
				}
				_controller.Generate(this.ParentForm);
			}
			else
			{
				// Bind must be called before generating.
				throw new ApplicationException("Nothing to generate: document not binded to editor!");
			}
		}
		/// <summary>
		/// Reset control state
		/// </summary>
		protected void _UpdateControls()
		{
			caption.Text = _document.Name.Trim();
			if (_widgets != null)
			{
				foreach (IElementWidget old in _widgets.Values)
				{
					((UserControl) old).Dispose();
				}
			}
			_widgets = new Hashtable();
			this.SuspendLayout();
			panel.Size = new Size(panel.Size.Width, 0);
			int pheight = 0;
			foreach (IElement elem in _document.GetElements())
			{
				// Invisible elements get no widget.
				if (elem.Kind != ElementType.INVISIBLE)
				{
					// The widget type is looked up by element name, so a type must be registered
					// under that name.
					IElementWidget widget = WidgetFactory.TheInstance.Produce(elem.Name);
					UserControl ctl = (UserControl) widget;
					_widgets[elem] = widget;
					widget.Bind(elem);
					widget.Parent = panel;
					widget.Dock = DockStyle.Top;
					// Height stops growing once it reaches 400, and the AutoScroll panel scrolls
					// the rest. With 150-pixel widgets and padding 5: 155, 310, 465, then no
					// further growth.
					if (pheight < 400) pheight += ctl.Size.Height + panel.DockPadding.Top;
				}
			}
			panel.Size = new Size(panel.Size.Width, pheight);
			// Height is 40 plus the panel height, leaving room for the caption above the panel at
			// y = 35.
			this.Size = new Size(
				this.Size.Width + panel.DockPadding.Left + panel.DockPadding.Right, 
				40 + panel.Size.Height
			);
			this.ResumeLayout();
		}

		private void caption_TextChanged(object sender, System.EventArgs e)
		{
		
		}
	}
}
