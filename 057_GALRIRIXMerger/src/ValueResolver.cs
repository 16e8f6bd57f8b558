/*
 * A dialog that lets the user settle one conflicting field by keeping its old or new value or
 * typing a merged one. The constructor swaps the three designer text boxes for editors made by the
 * field, fills and locks them, then resizes the form. The Resize handler lays the editors out
 * again from the recorded designer sizes. The link labels copy old or new into the merged editor,
 * and OK writes the merged editor's text back to the field.
 */
using System.ComponentModel;
using System.Drawing;

namespace GALRIRIX.Merger
{
	/// <summary>
	/// Summary description for ValueResolver.
	/// </summary>
	public class ValueResolver : System.Windows.Forms.Form
	{
		/// <summary>
		/// Form size right after InitializeComponent; while it is still 0,0 the Resize handler does
		/// nothing.
		/// </summary>
		private System.Drawing.Size m_OriginalFormSize = new Size(0,0);
		private System.Drawing.Size m_OriginalCurrentFiledSize = new System.Drawing.Size(0, 0);

		private System.Drawing.Size m_OriginalLabelMergedSize = new System.Drawing.Size(0, 0);
		private System.Drawing.Point m_OriginalCurrentFieldLocation = new System.Drawing.Point(0, 0);
		private System.Drawing.Point m_OriginalLabelMergepLocation = new System.Drawing.Point(0, 0);
		/// <summary>
		/// Holds lMerged's starting location; Resize moves lMerged from it.
		/// </summary>
		private System.Drawing.Point m_OriginalGroupBoxSplitterLocation = new System.Drawing.Point(0, 0);

		private System.Drawing.Size m_FormSizeFixer = new System.Drawing.Size(0, 0);
		int m_OriginalLinkPositionY = 0;

		private System.Windows.Forms.Control m_ResolverControlCurrent = null;
		private System.Windows.Forms.Control m_ResolverControlOld = null;
		private System.Windows.Forms.Control m_ResolverControlMerged = null;

		private FieldValues m_Field = null;
		public System.Windows.Forms.Button btnOk;

		protected System.Windows.Forms.Button btnCancel;
		private System.Windows.Forms.TextBox txtOld;
		private System.Windows.Forms.Label lOld;
		private System.Windows.Forms.Label lNew;
		private System.Windows.Forms.TextBox txtNew;

		private System.Windows.Forms.LinkLabel linkOld;
		private System.Windows.Forms.LinkLabel linkNew;
		private System.Windows.Forms.Label lMerged;
		private System.Windows.Forms.TextBox txtMerged;
		private System.Windows.Forms.Label lName;
		private System.Windows.Forms.GroupBox gboxSplitter;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		protected System.ComponentModel.Container components = null;

		public ValueResolver( FieldValues field )
		{
			m_Field = field;
			InitializeComponent();

			string name = field.Name;
			string sgroupName = field.GroupName;
			// Example: group "A", name "B" gives Поле "A\B" :, while an empty group name drops the
			// prefix.
			lName.Text = ( sgroupName == "" ? string.Format( "Поле \"{0}\" :", name ) : string.Format( "Поле \"{0}\\{1}\" :", sgroupName, name ));

			lOld.Text = "Старое значение";
			lNew.Text = "Новое значение";
			lMerged.Text = "Оставить значение";

			linkNew.Text = string.Format( "{0} Оставить новое значение", '↓' );
			linkOld.Text = string.Format( "{0} Оставить старое значение", '↓' );

			// Captured after InitializeComponent but before the editors replace the text boxes, so
			// these are designer positions that Resize offsets from.
			m_OriginalFormSize = this.Size;
			m_OriginalCurrentFiledSize = txtNew.Size;
			m_OriginalLabelMergedSize = txtMerged.Size;
			m_OriginalCurrentFieldLocation	= txtNew.Location;
			m_OriginalLabelMergepLocation = txtMerged.Location;
			m_OriginalLinkPositionY = linkNew.Location.Y;
			m_OriginalGroupBoxSplitterLocation = lMerged.Location;

			// Order matters: each call overwrites m_FormSizeFixer, so the final form resize uses
			// the merged editor's natural size against txtNew's designer size. For example, an
			// editor 300 wide grows the form by (300-196)*2 = 208, which raises Resize and lays
			// the editors out again.
			m_ResolverControlCurrent = CreateResolverControl( field, txtNew );
			m_ResolverControlOld = CreateResolverControl( field, txtOld );
			m_ResolverControlMerged = CreateResolverControl( field, txtMerged );

			SetResolverControlValue( m_ResolverControlCurrent, field.New );
			SetResolverControlValue( m_ResolverControlOld, field.Old );
			SetResolverControlValue( m_ResolverControlMerged, field.Merged );

            // Only the merged editor stays editable, and only TextBox editors are locked.
            SetResolverControlReadOnly( m_ResolverControlCurrent );
            SetResolverControlReadOnly( m_ResolverControlOld );
            
            // И размер окошка в целом
			this.Size = new Size( m_OriginalFormSize.Width + (m_FormSizeFixer.Width - txtNew.Size.Width)*2, 
								  m_OriginalFormSize.Height + (m_FormSizeFixer.Height - txtNew.Size.Height)*2 );
		}

		/// <summary>
		/// Puts the field's editor where the text box was, with the same size and tab index, then
		/// removes the box; the box keeps its Size, which the constructor still reads afterwards.
		/// </summary>
		System.Windows.Forms.Control CreateResolverControl( FieldValues field, System.Windows.Forms.TextBox txtBox )
		{
			System.Windows.Forms.Control ctrl = field.CreateEditor();
			m_FormSizeFixer = ctrl.Size;
			ctrl.Size = txtBox.Size;
			ctrl.TabIndex = txtBox.TabIndex;
			ctrl.Location = txtBox.Location;
			Controls.Add( ctrl );
			Controls.Remove( txtBox );
			return ctrl;
		}

		/// <summary>
		/// Only TextBox editors receive a value; for any other control this does nothing.
		/// </summary>
		void	SetResolverControlValue( System.Windows.Forms.Control ctrl, string val )
		{
			if( ctrl is System.Windows.Forms.TextBox )
			{
				System.Windows.Forms.TextBox txt = (ctrl as System.Windows.Forms.TextBox);
				txt.Text = val;
			}
		}

		void	SetResolverControlReadOnly( System.Windows.Forms.Control ctrl )
		{
			if( ctrl is System.Windows.Forms.TextBox )
			{
				System.Windows.Forms.TextBox txt = (ctrl as System.Windows.Forms.TextBox);
				txt.ReadOnly = true;
			}
		}

		/// <summary>
		/// Returns an empty string for editors that are not TextBox, so OK then stores an empty
		/// Merged value.
		/// </summary>
		string GetResolverControlText( System.Windows.Forms.Control ctrl )
		{
			if( ctrl is System.Windows.Forms.TextBox )
			{
				System.Windows.Forms.TextBox txt = (ctrl as System.Windows.Forms.TextBox);
				return txt.Text;
			}
			else
			{
				return "";
			}
		}

		/// <summary>
		/// Disposes designer components only when called from Dispose, not from the finalizer.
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

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		protected void InitializeComponent()
		{
			System.Resources.ResourceManager res = new System.Resources.ResourceManager(typeof(ValueResolver));
			this.btnOk = new System.Windows.Forms.Button();
			this.btnCancel = new System.Windows.Forms.Button();
			this.txtOld = new System.Windows.Forms.TextBox();
			this.lOld = new System.Windows.Forms.Label();
			this.lNew = new System.Windows.Forms.Label();
			this.txtNew = new System.Windows.Forms.TextBox();
			this.linkOld = new System.Windows.Forms.LinkLabel();
			this.linkNew = new System.Windows.Forms.LinkLabel();
			this.lMerged = new System.Windows.Forms.Label();
			this.txtMerged = new System.Windows.Forms.TextBox();
			this.lName = new System.Windows.Forms.Label();
			this.gboxSplitter = new System.Windows.Forms.GroupBox();
			this.SuspendLayout();
			// 
			// btnOk
			// 
			this.btnOk.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.btnOk.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.btnOk.Location = new System.Drawing.Point(268, 168);
			this.btnOk.Name = "btnOk";
			this.btnOk.Size = new System.Drawing.Size(96, 24);
			this.btnOk.TabIndex = 5;
			this.btnOk.Text = "OК";
			this.btnOk.Click += new System.EventHandler(this.btnOk_Click);
			// 
			// btnCancel
			// 
			this.btnCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.btnCancel.Location = new System.Drawing.Point(372, 168);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Size = new System.Drawing.Size(96, 24);
			this.btnCancel.TabIndex = 6;
			this.btnCancel.Text = "Отмена";
			// 
			// txtOld
			// 
			this.txtOld.Location = new System.Drawing.Point(44, 60);
			this.txtOld.Name = "txtOld";
			this.txtOld.Size = new System.Drawing.Size(196, 20);
			this.txtOld.TabIndex = 7;
			this.txtOld.Text = "Old";
			// 
			// lOld
			// 
			this.lOld.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.lOld.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.lOld.Location = new System.Drawing.Point(24, 40);
			this.lOld.Name = "lOld";
			this.lOld.Size = new System.Drawing.Size(216, 16);
			this.lOld.TabIndex = 8;
			this.lOld.Text = "С";
			// 
			// lNew
			// 
			this.lNew.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.lNew.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.lNew.Location = new System.Drawing.Point(252, 40);
			this.lNew.Name = "lNew";
			this.lNew.Size = new System.Drawing.Size(216, 16);
			this.lNew.TabIndex = 9;
			this.lNew.Text = "И";
			// 
			// txtNew
			// 
			this.txtNew.Location = new System.Drawing.Point(272, 60);
			this.txtNew.Name = "txtNew";
			this.txtNew.Size = new System.Drawing.Size(196, 20);
			this.txtNew.TabIndex = 10;
			this.txtNew.Text = "New";
			// 
			// linkOld
			// 
			this.linkOld.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.linkOld.Font = new System.Drawing.Font("Times New Roman", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.linkOld.Location = new System.Drawing.Point(44, 84);
			this.linkOld.Name = "linkOld";
			this.linkOld.Size = new System.Drawing.Size(196, 16);
			this.linkOld.TabIndex = 11;
			this.linkOld.TabStop = true;
			this.linkOld.Text = "Оставить старое значение";
			this.linkOld.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			this.linkOld.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler( this.linkOld_LinkClicked );
			// 
			// linkNew
			// 
			this.linkNew.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.linkNew.Font = new System.Drawing.Font("Times New Roman", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.linkNew.Location = new System.Drawing.Point(272, 84);
			this.linkNew.Name = "linkNew";
			this.linkNew.Size = new System.Drawing.Size(196, 16);
			this.linkNew.TabIndex = 12;
			this.linkNew.TabStop = true;
			this.linkNew.Text = "Оставить новое значение";
			this.linkNew.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			this.linkNew.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler( this.linkNew_LinkClicked );
			// 
			// lMerged
			// 
			this.lMerged.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.lMerged.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.lMerged.Location = new System.Drawing.Point(24, 108);
			this.lMerged.Name = "lMerged";
			this.lMerged.Size = new System.Drawing.Size(444, 16);
			this.lMerged.TabIndex = 13;
			this.lMerged.Text = "О";
			// 
			// txtMerged
			// 
			this.txtMerged.Location = new System.Drawing.Point(44, 128);
			this.txtMerged.Name = "txtMerged";
			this.txtMerged.Size = new System.Drawing.Size(424, 20);
			this.txtMerged.TabIndex = 14;
			this.txtMerged.Text = "Merged";
			// 
			// lName
			// 
			this.lName.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.lName.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.lName.Location = new System.Drawing.Point(12, 12);
			this.lName.Name = "lName";
			this.lName.Size = new System.Drawing.Size(456, 16);
			this.lName.TabIndex = 15;
			this.lName.Text = "Поле \"Примечания\" :";
			// 
			// gboxSplitter
			// 
			this.gboxSplitter.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.gboxSplitter.Location = new System.Drawing.Point(0, 156);
			this.gboxSplitter.Name = "gboxSplitter";
			this.gboxSplitter.Size = new System.Drawing.Size(484, 4);
			this.gboxSplitter.TabIndex = 16;
			this.gboxSplitter.TabStop = false;
			this.gboxSplitter.Text = "gboxSplitter";
			// 
			// ValueResolver
			// 
			this.AcceptButton = this.btnOk;
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.CancelButton = this.btnCancel;
			this.ClientSize = new System.Drawing.Size(484, 205);
			this.Controls.Add( this.gboxSplitter );
			this.Controls.Add( this.lName );
			this.Controls.Add( this.txtMerged );
			this.Controls.Add( this.txtNew );
			this.Controls.Add( this.txtOld );
			this.Controls.Add( this.lMerged );
			this.Controls.Add( this.linkNew );
			this.Controls.Add( this.linkOld );
			this.Controls.Add( this.lNew );
			this.Controls.Add( this.lOld );
			this.Controls.Add( this.btnCancel );
			this.Controls.Add( this.btnOk );
			this.Icon = ((System.Drawing.Icon)(res.GetObject( "$this.Icon" )));
			this.MinimumSize = new System.Drawing.Size(492, 232);
			this.Name = "ValueResolver";
			this.ShowInTaskbar = false;
			this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Исправление конфликта между значениями полей";
			this.Resize += new System.EventHandler( this.ValueResolver_Resize );
			this.ResumeLayout( false );

		}
		#endregion

		/// <summary>
		/// Runs before the dialog closes with OK; Cancel skips it and leaves the field unchanged.
		/// </summary>
		protected void btnOk_Click(object sender, System.EventArgs e)
		{
			m_Field.Merged = GetResolverControlText( m_ResolverControlMerged );
		}

		private void ValueResolver_Resize(object sender, System.EventArgs e)
		{
			if( m_OriginalFormSize.Width != 0 && m_OriginalFormSize.Height != 0 )
			{
				// Each dimension is original minus current, so growth is negative. Example: a form
				// 100 wider gives -100, so the old and new editors become 196+50 = 246 wide.
				System.Drawing.Size	sizeDiff = m_OriginalFormSize - this.Size;
				Size sizeField = new System.Drawing.Size( m_OriginalCurrentFiledSize.Width - sizeDiff.Width/2, m_OriginalCurrentFiledSize.Height - sizeDiff.Height/2 );
				m_ResolverControlCurrent.Size = sizeField;
				m_ResolverControlOld.Size = sizeField;
        
				Size sizeLink = new System.Drawing.Size( sizeField.Width, linkNew.Size.Height );
				linkNew.Size = sizeLink;
				linkOld.Size = sizeLink;

				Point locationField = new Point( m_OriginalCurrentFieldLocation.X - sizeDiff.Width/2, m_OriginalCurrentFieldLocation.Y );
       
				// lNew and linkNew move by the gap to the current editor's old X, so this must run
				// before that editor is moved below; e.g. 272 becomes 322.
				lNew.Location = new Point( lNew.Location.X + locationField.X - m_ResolverControlCurrent.Location.X, lNew.Location.Y );
				linkNew.Location = new Point( linkNew.Location.X + locationField.X - m_ResolverControlCurrent.Location.X, m_OriginalLinkPositionY - sizeDiff.Height/2 );
				linkOld.Location = new Point( linkOld.Location.X, m_OriginalLinkPositionY - sizeDiff.Height/2 );

				m_ResolverControlCurrent.Location = locationField;

				// The merged editor takes the full width change but only half the height change;
				// e.g. 40 taller gives height 40 and Y 148.
				m_ResolverControlMerged.Size = new Size( m_OriginalLabelMergedSize.Width - sizeDiff.Width, m_OriginalLabelMergedSize.Height - sizeDiff.Height/2 );
				m_ResolverControlMerged.Location = new Point(m_ResolverControlMerged.Location.X, m_OriginalLabelMergepLocation.Y - sizeDiff.Height/2 );

				lMerged.Location = new Point( lMerged.Location.X, m_OriginalGroupBoxSplitterLocation.Y - sizeDiff.Height/2 );
			}
		}

		/// <summary>
		/// Copies only into the merged editor; the field itself changes only when OK is pressed.
		/// </summary>
		private void linkOld_LinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
		{
			SetResolverControlValue( m_ResolverControlMerged, GetResolverControlText( m_ResolverControlOld ) );
		}

		/// <summary>
		/// Same as linkOld_LinkClicked, but takes the new value.
		/// </summary>
		private void linkNew_LinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
		{
			SetResolverControlValue( m_ResolverControlMerged, GetResolverControlText( m_ResolverControlCurrent ) );
		}
	}
}
