/*
 * A WinForms dialog that hosts a web page for editing premise details and exchanges those details
 * with it as JSON. The class is COM-visible and implements IExternalPremiseProps, so its public
 * GetViewContent and Save can be called through COM. GetViewContent hands out the current
 * PremiseFormInfo. Save replaces PremiseFormInfo, sets DialogResult to OK and closes the form,
 * leaving the result in PremiseFormInfo.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using OBVEVO.WebForms;
using OBVEVO.WebForms.Helpers;
using OBVEVO.WebForms.Interfaces.BrowsersExternal.Premise;
using OBVEVO.Data.CS.BuildingDeveloper.Premise;
using Newtonsoft.Json;
using System.Runtime.InteropServices;

namespace GARTARO.Data.CS.BuildingDeveloper.Premise
{
	[ComVisible(true)]
	public class FormPremiseProps : WebBrowserFormBase, IExternalPremiseProps
	{
		#region fields

		private PremiseFormInfo _premiseFormInfo;
		
		private IContainer _components;

		#endregion

		#region Constructors

		public FormPremiseProps(PremiseFormInfo premiseFormInfo)
		{
			InitializeComponent();
			PremiseFormInfo = premiseFormInfo;
		}

		/// <summary>
		/// The parameterless constructor starts from a newly constructed PremiseFormInfo.
		/// </summary>
		public FormPremiseProps()
			: this(new PremiseFormInfo())
		{
		}

		#endregion

		#region events

		private void FormPremiseProps_Load(object sender, EventArgs e)
		{
			// Script errors on the page are not suppressed, so they surface as the browser's error
			// dialogs.
			WebBrowser.ScriptErrorsSuppressed = false;
			WebBrowser.Navigate(PathHelper.PremiseProps);
			SetContextMenuItemForInputElement();
			SendScreenToGoogleAnalitycs(Text);
		}

		#endregion

		#region Properties

		public PremiseFormInfo PremiseFormInfo
		{
			get { return _premiseFormInfo; }
			private set { _premiseFormInfo = value; }
		}

		#endregion

		#region Methods

		public string GetViewContent()
		{
			return JsonConvert.SerializeObject(PremiseFormInfo);
		}

		public void Save(string premiseInfoJSON)
		{
			PremiseFormInfo = JsonConvert.DeserializeObject<PremiseFormInfo>(premiseInfoJSON);
			// DialogResult is set before closing so that a ShowDialog caller sees OK.
			DialogResult = DialogResult.OK;
			CloseForm();
		}

		#endregion

		#region Windows Form Designer generated code

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing && (_components != null))
			{
				_components.Dispose();
			}
			base.Dispose(disposing);
		}

		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			SuspendLayout();
			AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
			AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
			ClientSize = new System.Drawing.Size(705, 562);
			Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
			FormBorderStyle = FormBorderStyle.Fixed3D;
			Location = new System.Drawing.Point(0, 0);
			MaximizeBox = false;
			MinimizeBox = false;
			Name = "FormPremiseProps";
			StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			Text = "Сведения о помещении";
			Load += FormPremiseProps_Load;
			ResumeLayout(false);
		}

		#endregion
	}
}
