/*
 * A user control with two drop-down lists, one for horizontal and one for vertical alignment, that
 * converts between AlignMode values and the texts shown in the lists. The AlignX and AlignY
 * setters turn a mode into its text through TextX or TextY and select that item. Their getters
 * turn the selected text back into a mode by comparing strings. A selection change in either list
 * raises ChangeEvent through OnChange.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace GALRIRIX.PrintEnvelope
{
	/// <summary>
	/// Summary description for UCAlign.
	/// </summary>
	public class UCAlign : System.Windows.Forms.UserControl
	{
		private System.Windows.Forms.ComboBox cboxAlignX;
		private System.Windows.Forms.Label lAlignY;
		private System.Windows.Forms.Label lAlignX;
		private System.Windows.Forms.Label lAlign;
		private System.Windows.Forms.ComboBox cboxAlignY;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		public UCAlign()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

			// The designer has already filled both lists with these same texts, so they are
			// cleared first; without this each item would appear twice.
			cboxAlignX.Items.Clear();
			cboxAlignX.Items.Add(m_Text_x_left);
			cboxAlignX.Items.Add(m_Text_x_middle);
			cboxAlignX.Items.Add(m_Text_x_right);
			
			cboxAlignY.Items.Clear();
			cboxAlignY.Items.Add(m_Text_y_left);
			cboxAlignY.Items.Add(m_Text_y_middle);
			cboxAlignY.Items.Add(m_Text_y_right);
		}

		/// <summary>
		/// Appends the no-alignment entry to both lists so that AlignMode.None, which TextX and
		/// TextY map to m_Text_none, has an item to select; each call appends another copy.
		/// </summary>
		public void UseNone()
		{
			cboxAlignX.Items.Add(m_Text_none);
			cboxAlignY.Items.Add(m_Text_none);
		}

		private const string m_Text_x_left = "Влево";
		private const string m_Text_x_middle = "По центру";
		private const string m_Text_x_right = "Вправо";
		
		private const string m_Text_y_left = "По верху";
		/// <summary>
		/// Same text as the horizontal middle; the getters never confuse the two because each reads
		/// its own list and its own switch.
		/// </summary>
		private const string m_Text_y_middle = "По центру";
		private const string m_Text_y_right = "По низу";

		private const string m_Text_none = "Без выравнивания";


		/// <summary>
		/// Maps Left, Middle and Right to the horizontal texts; any other value, including None,
		/// gives the no-alignment text.
		/// </summary>
		public static string TextX(AlignMode a)
		{
			switch (a)
			{
				case AlignMode.Left:
					return m_Text_x_left;
				case AlignMode.Middle:
					return m_Text_x_middle;
				case AlignMode.Right:
					return m_Text_x_right;
				default:
					return m_Text_none;
			}
		}

		
		/// <summary>
		/// Reuses Left and Right for the vertical axis: Left gives the top text and Right the
		/// bottom text.
		/// </summary>
		public static string TextY(AlignMode a)
		{
			switch (a)
			{
				case AlignMode.Left:
					return m_Text_y_left;
				case AlignMode.Middle:
					return m_Text_y_middle;
				case AlignMode.Right:
					return m_Text_y_right;
				default:
					return m_Text_none;
			}
		}


		public AlignMode AlignX
		{
			set 
			{
				string s = TextX(value);
				// Selection is by string equality, so the value must be one of the list's texts;
				// the no-alignment text is only present after UseNone.
				cboxAlignX.SelectedItem = s;
			}
			get 
			{
				object o = cboxAlignX.SelectedItem;
				// No selection reads as None, and so does the no-alignment text, which matches no
				// case and falls through to the final return.
				if (o == null) return AlignMode.None;
				switch (o.ToString())
				{
					case m_Text_x_left:
						return AlignMode.Left;
					case m_Text_x_middle:
						return AlignMode.Middle;
					case m_Text_x_right:
						return AlignMode.Right;
				}
				return AlignMode.None;
			}
		}
		public AlignMode AlignY
		{
			get 
			{
				object o = cboxAlignY.SelectedItem;
				if (o == null) return AlignMode.None;
				switch (o.ToString())
				{
					case m_Text_y_left:
						return AlignMode.Left;
					case m_Text_y_middle:
						return AlignMode.Middle;
					case m_Text_y_right:
						return AlignMode.Right;
				}
				return AlignMode.None;
			}
			set 
			{
				string s = TextY(value);
				cboxAlignY.SelectedItem = s;
			}
		}

		/// <summary>
		/// Write-only; it switches both lists together and leaves the labels as they are.
		/// </summary>
		public bool Enabled
		{
			set
			{
				cboxAlignX.Enabled = value;
				cboxAlignY.Enabled = value;
			}
		}

		public delegate void ChangeHandler();
		public event ChangeHandler ChangeEvent;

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
			this.cboxAlignX = new System.Windows.Forms.ComboBox();
			this.lAlignY = new System.Windows.Forms.Label();
			this.lAlignX = new System.Windows.Forms.Label();
			this.lAlign = new System.Windows.Forms.Label();
			this.cboxAlignY = new System.Windows.Forms.ComboBox();
			this.SuspendLayout();
			// 
			// cboxAlignX
			// 
			this.cboxAlignX.Anchor = ((System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right));
			this.cboxAlignX.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboxAlignX.Items.AddRange(new object[] {
															"Влево",
															"По центру",
															"Вправо"});
			this.cboxAlignX.Location = new System.Drawing.Point(108, 32);
			this.cboxAlignX.Name = "cboxAlignX";
			this.cboxAlignX.Size = new System.Drawing.Size(80, 21);
			this.cboxAlignX.TabIndex = 17;
			this.cboxAlignX.SelectedValueChanged += new System.EventHandler(this.cboxAlignX_SelectedValueChanged);
			// 
			// lAlignY
			// 
			this.lAlignY.Location = new System.Drawing.Point(12, 60);
			this.lAlignY.Name = "lAlignY";
			this.lAlignY.Size = new System.Drawing.Size(92, 21);
			this.lAlignY.TabIndex = 16;
			this.lAlignY.Text = "По вертикали:";
			this.lAlignY.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lAlignX
			// 
			this.lAlignX.Location = new System.Drawing.Point(12, 32);
			this.lAlignX.Name = "lAlignX";
			this.lAlignX.Size = new System.Drawing.Size(92, 21);
			this.lAlignX.TabIndex = 15;
			this.lAlignX.Text = "По горизонтали:";
			this.lAlignX.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lAlign
			// 
			this.lAlign.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.lAlign.Location = new System.Drawing.Point(4, 4);
			this.lAlign.Name = "lAlign";
			this.lAlign.Size = new System.Drawing.Size(184, 23);
			this.lAlign.TabIndex = 14;
			this.lAlign.Text = "Выровнять:";
			this.lAlign.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// cboxAlignY
			// 
			this.cboxAlignY.Anchor = ((System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right));
			this.cboxAlignY.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboxAlignY.Items.AddRange(new object[] {
															"По верху",
															"По центру",
															"По низу"});
			this.cboxAlignY.Location = new System.Drawing.Point(108, 60);
			this.cboxAlignY.Name = "cboxAlignY";
			this.cboxAlignY.Size = new System.Drawing.Size(80, 21);
			this.cboxAlignY.TabIndex = 18;
			this.cboxAlignY.SelectedValueChanged += new System.EventHandler(this.cboxAlignY_SelectedValueChanged);
			// 
			// UCAlign
			// 
			this.Controls.AddRange(new System.Windows.Forms.Control[] {
																		  this.cboxAlignY,
																		  this.cboxAlignX,
																		  this.lAlignY,
																		  this.lAlignX,
																		  this.lAlign});
			this.Name = "UCAlign";
			this.Size = new System.Drawing.Size(192, 88);
			this.ResumeLayout(false);

		}
		#endregion

		/// <summary>
		/// Raises ChangeEvent only when a handler is subscribed.
		/// </summary>
		private void OnChange()
		{
			if (ChangeEvent != null)
			{
				ChangeEvent();
			}
		}
		private void cboxAlignX_SelectedValueChanged(object sender, System.EventArgs e)
		{
			OnChange();
		}

		/// <summary>
		/// Public entry with an EventHandler signature that raises ChangeEvent exactly as a
		/// vertical selection change would.
		/// </summary>
		public void RevertAlignY(object sender, System.EventArgs e)
		{
			cboxAlignY_SelectedValueChanged(sender, e);
		}
		private void cboxAlignY_SelectedValueChanged(object sender, System.EventArgs e)
		{
			OnChange();
		}
	}
}
