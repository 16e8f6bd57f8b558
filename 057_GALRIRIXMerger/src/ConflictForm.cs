/*
 * Dialog that shows one object's old, new and merged field values in a ConflictUC and lets the
 * user choose a decision. The values reach the control through the constructor, SetValues or
 * SetConflict. Decision reads and writes the control's own decision, and MergedObj reads the
 * merged object from the values given last. OK and Cancel close the dialog with the matching
 * DialogResult, and the settings button opens the control's parameter editor.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace GALRIRIX.Merger
{
	/// <summary>
	/// Summary description for ConflictForm.
	/// </summary>
	public class ConflictForm : System.Windows.Forms.Form
	{
		#region Components
		protected System.Windows.Forms.Button btnOk;
		protected GALRIRIX.Merger.ConflictUC ucConflict;
		protected System.Windows.Forms.Button btnParams;
		protected System.Windows.Forms.Button btnCancel;
		#endregion
		protected IObjectValues m_Fields;

		public ConflictDecision Decision
		{
			get{return ucConflict.Decision;}
			set{ucConflict.Decision = value;}
		}

		public object MergedObj
		{
			get{return m_Fields.Merged;}
		}
		public ConflictForm(IObjectValues ovalues)
		{
			m_Fields = ovalues;
			InitializeComponent();
			ucConflict.SetData(m_Fields);
		}
		/// <summary>
		/// Leaves m_Fields unset, so SetValues or SetConflict must run before MergedObj is read.
		/// </summary>
		public ConflictForm()
		{
			InitializeComponent();
		}
		public void SetValues(IObjectValues ovalues)
		{
			m_Fields = ovalues;
			ucConflict.SetData(m_Fields);
		}
		public void SetConflict(Conflict conflict)
		{
			m_Fields = conflict;
			Decision = conflict.Decision;		
			ucConflict.SetData(m_Fields);
		}
		public void DefaultMerge()
		{
			ucConflict.DefaultMerge();
		}
		protected override void Dispose(bool disposing)
		{
			base.Dispose(disposing);
		}
		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		protected void InitializeComponent()
		{
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(ConflictForm));
			this.btnOk = new System.Windows.Forms.Button();
			this.btnCancel = new System.Windows.Forms.Button();
			this.ucConflict = new ConflictUC();
			this.btnParams = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// btnOk
			// 
			this.btnOk.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
			this.btnOk.DialogResult = DialogResult.OK;
			this.btnOk.ImeMode = ImeMode.NoControl;
			this.btnOk.Location = new System.Drawing.Point(360, 374);
			this.btnOk.Name = "btnOk";
			this.btnOk.Size = new System.Drawing.Size(80, 24);
			this.btnOk.TabIndex = 0;
			this.btnOk.Text = "ОК";
			// 
			// btnCancel
			// 
			this.btnCancel.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
			this.btnCancel.DialogResult = DialogResult.Cancel;
			this.btnCancel.ImeMode = ImeMode.NoControl;
			this.btnCancel.Location = new System.Drawing.Point(448, 374);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Size = new System.Drawing.Size(80, 24);
			this.btnCancel.TabIndex = 1;
			this.btnCancel.Text = "Отмена";
			// 
			// ucConflict
			// 
			this.ucConflict.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right | AnchorStyles.Bottom;
			this.ucConflict.AutoScroll = true;
			this.ucConflict.AutoScrollMinSize = new System.Drawing.Size(392, 288);
			this.ucConflict.Decision = GALRIRIX.Merger.ConflictDecision.Merge;
			this.ucConflict.Location = new System.Drawing.Point(0, 0);
			this.ucConflict.Name = "ucConflict";
			this.ucConflict.Size = new System.Drawing.Size(536, 368);
			this.ucConflict.TabIndex = 0;
			// 
			// btnParams
			// 
			this.btnParams.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
			this.btnParams.ImeMode = ImeMode.NoControl;
			this.btnParams.Location = new System.Drawing.Point(8, 374);
			this.btnParams.Name = "btnParams";
			this.btnParams.Size = new System.Drawing.Size(80, 24);
			this.btnParams.TabIndex = 2;
			this.btnParams.Text = "Настройки…";
			this.btnParams.Click += new System.EventHandler(this.btnParams_Click);
			// 
			// ConflictForm
			// 
			this.AcceptButton = this.btnOk;
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.CancelButton = this.btnCancel;
			this.ClientSize = new System.Drawing.Size(536, 406);
			this.Controls.Add(this.btnParams);
			this.Controls.Add(this.ucConflict);
			this.Controls.Add(this.btnCancel);
			this.Controls.Add(this.btnOk);
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.KeyPreview = true;
			this.MinimumSize = new System.Drawing.Size(400, 360);
			this.Name = "ConflictForm";
			this.ShowInTaskbar = false;
			this.SizeGripStyle = SizeGripStyle.Show;
			this.StartPosition = FormStartPosition.CenterParent;
			this.Text = "Мастер слияния информации о контрагентах";
			this.ResumeLayout(false);
		}
		#endregion

		private void btnParams_Click(object sender, System.EventArgs e)
		{
			ucConflict.EditParameters();
		}

	}
}
