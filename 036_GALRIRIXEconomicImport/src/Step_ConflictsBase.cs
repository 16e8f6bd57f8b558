/*
 * Hosts a conflicts view for an import step and offers to save the conflicting entries to an XML
 * file. DataLoad passes the conflict list to the view and keeps it, with a file-name prefix, for
 * the save button, which hands both to the overridable ExporterToXMLFile.
 */
using System;
using System.Windows.Forms;
using System.Collections;
using System.Text;

namespace GALRIRIX.Economic.Import
{
	public class Step_ConflictsBase : UserControl
	{
		private System.ComponentModel.Container components = null;
		public Panel pnl;
		public GALRIRIX.Merger.ConflictsUC ucConflicts;
		/// <summary>
		/// Defaults to "noname" with the suffix when no prefix was given. For example, the prefix
		/// "bank" gives "bank.conflicted.subj.xml".
		/// </summary>
		private Button btnSaveConflict;
		private string m_file_name_prefix = string.Empty;
		private ArrayList m_Conflicts = new ArrayList();

		public Step_ConflictsBase()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
			ucConflicts.ChangeArrowsToTriangles();
		}

		public void DataLoad(ArrayList conflicts, string DefaultFileNamePrefix)
		{
			ucConflicts.DataLoad(conflicts);
			m_file_name_prefix = DefaultFileNamePrefix;
			m_Conflicts = conflicts;
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				if (components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}

		#region Component Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.pnl = new System.Windows.Forms.Panel();
			this.btnSaveConflict = new System.Windows.Forms.Button();
			this.ucConflicts = new GALRIRIX.Merger.ConflictsUC();
			this.pnl.SuspendLayout();
			this.SuspendLayout();
			// 
			// pnl
			// 
			this.pnl.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.pnl.Controls.AddRange(new System.Windows.Forms.Control[] {
            this.btnSaveConflict,
            this.ucConflicts});
			this.pnl.Location = new System.Drawing.Point(0, 0);
			this.pnl.Name = "pnl";
			this.pnl.Size = new System.Drawing.Size(600, 540);
			this.pnl.TabIndex = 0;
			this.pnl.VisibleChanged += new System.EventHandler(this.pnl_VisibleChanged);
			// 
			// btnSaveConflict
			// 
			this.btnSaveConflict.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left;
			this.btnSaveConflict.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.btnSaveConflict.Location = new System.Drawing.Point(16, 504);
			this.btnSaveConflict.Name = "btnSaveConflict";
			this.btnSaveConflict.Size = new System.Drawing.Size(264, 23);
			this.btnSaveConflict.TabIndex = 2;
			this.btnSaveConflict.Text = "Сохранить конфликтующих контрагентов";
			this.btnSaveConflict.Click += new System.EventHandler(this.buttonSaveConflictsToFile_Click);
			// 
			// ucConflicts
			// 
			this.ucConflicts.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.ucConflicts.AutoScroll = true;
			this.ucConflicts.AutoScrollMinSize = new System.Drawing.Size(384, 168);
			this.ucConflicts.Location = new System.Drawing.Point(8, 8);
			this.ucConflicts.Name = "ucConflicts";
			this.ucConflicts.Size = new System.Drawing.Size(584, 490);
			this.ucConflicts.TabIndex = 0;
			// 
			// Step_Conflicts
			// 
			this.Controls.Add(this.pnl);
			this.Name = "Step_Conflicts";
			this.Size = new System.Drawing.Size(600, 540);
			this.pnl.ResumeLayout(false);
			this.ResumeLayout(false);

		}

		#endregion

		private void buttonSaveConflictsToFile_Click(object sender, System.EventArgs e)
		{
			StringBuilder sb = new StringBuilder();
			sb.Append(m_file_name_prefix.Length == 0 ? "noname" : m_file_name_prefix);
			string suffix = ".conflicted.subj.xml";
			sb.Append(suffix);
			string default_file_name = sb.ToString();
			using (System.Windows.Forms.SaveFileDialog fileDialog = new System.Windows.Forms.SaveFileDialog())
			{
				fileDialog.FileName = default_file_name;
				fileDialog.Filter = "Файлы XML (*.xml)|*.xml";
				fileDialog.Title = "Сохранение конфликтующих контрагентов";
				if (fileDialog.ShowDialog() == DialogResult.OK)
				{
					this.ExporterToXMLFile(m_Conflicts, fileDialog.FileName);
				}
			}
		}

		/// <summary>
		/// The base does nothing, so what the save button writes depends on an override.
		/// </summary>
		virtual protected void ExporterToXMLFile(ArrayList m_Conflicts, string file_name)
		{

		}

		/// <summary>
		/// When the control becomes visible and the panel's parent implements IStepAssembly, the
		/// parent is asked to update its next-button text.
		/// </summary>
		private void pnl_VisibleChanged(object sender, EventArgs e)
		{
			Control parent_ctrl = pnl.Parent;
			if (this.Visible && (typeof(IStepAssembly).IsAssignableFrom(parent_ctrl.GetType())))
				((IStepAssembly)parent_ctrl).SetNextButtonText();
		}
	}
}
