/*
 * Hosts a WizardBase control filling the whole form, sized to the wizard's own size. The wizard's
 * DataLoad runs in the constructor and its DataSave whenever the form is closing.
 */
using System.Windows.Forms;
using System.ComponentModel;

namespace OBVEVO.Common.CS.UI.Dialogs
{
	/// <summary>
	/// Summary description for WizardBaseForm.
	/// </summary>
	public class WizardBaseForm : System.Windows.Forms.Form
	{		
		private System.ComponentModel.Container components = null;
		private WizardBase wb;

		public WizardBaseForm(WizardBase wb)
		{
			InitializeComponent();
			this.wb = wb;
			// Set after InitializeComponent, so the wizard's size replaces the form's default
			// 544x266 client area.
			this.ClientSize = wb.Size;
			wb.Dock = DockStyle.Fill;
			wb.Location = new System.Drawing.Point(0,0);
			this.Controls.Add(wb);
			wb.Parent = this;
			wb.DataLoad();
		}

		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if ( components != null )
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		private void InitializeComponent()
		{
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(544, 266);
			this.Name = "WizardBaseForm";			
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "WizardBaseForm";		
			this.Closing += new CancelEventHandler(this.WizardBaseForm_Closing);		
		}

		private void WizardBaseForm_Closing(object sender,CancelEventArgs e)
		{
			wb.DataSave();
		}

	}
}
