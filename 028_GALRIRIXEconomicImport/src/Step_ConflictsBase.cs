/*
 * Shows a list of conflicts in a ConflictsUC and lets the user save them to an XML file. DataLoad
 * gives the list to the control and keeps it with a file name prefix for the save dialog. The save
 * button proposes a default name and passes the list to ExporterToXMLFile, which does nothing in
 * this class; subclasses supply the writing by overriding it. When the panel becomes visible
 * inside an IStepAssembly, the parent's next-button text is refreshed.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Text;
using System.Windows.Forms;

namespace GALRIRIX.Economic.Import
{
	/// <summary>
	/// Summary description for Step_Conflicts.
	/// </summary>
	public class Step_ConflictsBase : System.Windows.Forms.UserControl
 {
  private System.ComponentModel.Container components = null;
  public System.Windows.Forms.Panel pnl;
  public GALRIRIX.Merger.ConflictsUC ucConflicts;
  private System.Windows.Forms.Button btnSaveConflict;
  private string m_DefaultFileNamePrefix = string.Empty;
  ArrayList m_Conflicts = new ArrayList();

  public Step_ConflictsBase()
  {
			InitializeComponent();
   this.ucConflicts.ChangeArrowsToTriangles();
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

		#region Designer generated code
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
   this.pnl.Anchor = (((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
    | System.Windows.Forms.AnchorStyles.Left)
    | System.Windows.Forms.AnchorStyles.Right);
   this.pnl.Controls.Add(this.btnSaveConflict);
   this.pnl.Controls.Add(this.ucConflicts);
   this.pnl.Location = new System.Drawing.Point(0, 0);
   this.pnl.Name = "pnl";
   this.pnl.Size = new System.Drawing.Size(600, 540);
   this.pnl.TabIndex = 0;
   this.pnl.VisibleChanged += new EventHandler(pnl_VisibleChanged);
   // 
   // btnSaveConflict
   // 
   this.btnSaveConflict.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
   this.btnSaveConflict.FlatStyle = System.Windows.Forms.FlatStyle.System;
   this.btnSaveConflict.Location = new System.Drawing.Point(16, 504);
   this.btnSaveConflict.Name = "btnSaveConflict";
   this.btnSaveConflict.Size = new System.Drawing.Size(264, 23);
   this.btnSaveConflict.TabIndex = 2;
   this.btnSaveConflict.Text = "Сохранить конфликтующих контрагентов";
   this.btnSaveConflict.Click += new System.EventHandler(this.btnSaveConflict_Click);
   // 
   // ucConflicts
   // 
   this.ucConflicts.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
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

  public void DataLoad(ArrayList conflicts, string DefaultFileNamePrefix)
  {
   ucConflicts.DataLoad(conflicts);
   m_DefaultFileNamePrefix = DefaultFileNamePrefix;
   this.m_Conflicts = conflicts;
  }

  private void btnSaveConflict_Click(object sender, System.EventArgs e)
  {
   StringBuilder conflicts = new StringBuilder();
   // For example, prefix "abc" gives "abc.conflicted.subj.xml" and an empty prefix gives
   // "noname.conflicted.subj.xml".
   conflicts.Append(m_DefaultFileNamePrefix.Length == 0 ? "noname" : m_DefaultFileNamePrefix);
   string si_conflicted_subj = ".conflicted.subj.xml";
   conflicts.Append(si_conflicted_subj);
   string fileName = conflicts.ToString();
   using (SaveFileDialog saveFile = new SaveFileDialog())
   {
    saveFile.FileName = fileName;
    saveFile.Filter = "Файлы XML (*.xml)|*.xml";
    saveFile.Title = "Сохранение конфликтующих контрагентов";
    if (saveFile.ShowDialog() == DialogResult.OK)
     ExporterToXMLFile(m_Conflicts, saveFile.FileName);
   }
  }

  /// <summary>
  /// Called only after the user confirms the save dialog, with the chosen path and the list from
  /// DataLoad.
  /// </summary>
  protected virtual void ExporterToXMLFile(ArrayList m_Conflicts, string file_name)
  {
  }

  private void pnl_VisibleChanged(object sender, EventArgs e)
  {
   // Acts only while this control is visible and the panel's parent implements IStepAssembly.
   if (this.Visible && typeof(IStepAssembly).IsAssignableFrom(pnl.Parent.GetType())) ((IStepAssembly)pnl.Parent).SetNextButtonText();
  }
 }
}
