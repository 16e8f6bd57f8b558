/*
 * A modal dialog that hosts a browser page for picking a registry owner and is marked visible to
 * COM. The page can read the current owner as JSON through PullLatest and send a chosen one back
 * through Push, which stores it and closes the dialog with OK. Pressing Escape in the browser
 * cancels the dialog instead. The caller reads the result through HookContextMenu after the dialog
 * closes.
 */
using App.Calendar2;
using App.Core;
using App.Resources;
using App.Views;
using Bankruptcy.Core;
using Newtonsoft.Json;
using System.ComponentModel;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace App.Forms
{
    [global::System.Runtime.InteropServices.ComVisible(true)]
    public class DebtBookSelectionByNameForm : BrowserFormBase, global::App.Core.IRefreshable
	{

		/// <summary>
		/// Returns the stored owner as is. The field initializer gives a new empty owner, so this
		/// is non-null until Push stores a deserialized value.
		/// </summary>
		public OBVEVO.Domain.Procedures.RegistryOwner HookContextMenu()
		{
			return this.registryOwner;
		}

        private void SetRegistryOwner(OBVEVO.Domain.Procedures.RegistryOwner value)
        {
            this.registryOwner = value;
        }

        /// <summary>
        /// A null argument keeps the empty owner from the field initializer rather than overwriting
        /// it with null.
        /// </summary>
        public DebtBookSelectionByNameForm(OBVEVO.Domain.Procedures.RegistryOwner regOwner = null)
		{
            this.InitializeComponent();
            if (regOwner != null)
            {
                SetRegistryOwner(regOwner);
            }
            this.browser.Navigate(AppPaths.DebtBookSelectionUrl());
            browser.PreviewKeyDown += Browser_PreviewKeyDown;
		}
        /// <summary>
        /// Browser keys are handled here because the hosted browser receives the key presses.
        /// Escape marks the dialog as cancelled before StartJobs runs.
        /// </summary>
        private void Browser_PreviewKeyDown(object sender, PreviewKeyDownEventArgs e)
        {
            if (e.KeyCode == Keys.Escape)
            {
                base.DialogResult = DialogResult.Cancel;
                this.StartJobs();
            }
        }

		public string PullLatest()
		{
			return JsonConvert.SerializeObject(this.HookContextMenu());
		}

		/// <summary>
		/// The owner is replaced before DialogResult is set. Setting DialogResult closes a modal
		/// form, so a caller reading HookContextMenu after ShowDialog sees the new value.
		/// </summary>
		public void Push(string data)
		{
            ControlPersonCache.Instance().QueueSave(string.Empty, string.Empty, string.Empty, DocumentCode.DebtBookSelection);
            this.SetRegistryOwner(JsonConvert.DeserializeObject<OBVEVO.Domain.Procedures.RegistryOwner>(data));
            base.DialogResult = DialogResult.OK;
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing && this.components != null)
			{
				this.components.Dispose();
			}
			base.Dispose(disposing);
		}

		private void InitializeComponent()
        {
            this.SuspendLayout();
            this.AutoScaleDimensions = new SizeF(96f, 96f);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.ClientSize = new System.Drawing.Size(834, 441);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.KeyPreview = true;
            this.Location = new System.Drawing.Point(0, 0);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = StringTable.DebtBookFormName();
            this.Text = StringTable.DebtBookFormTitle();
            this.ResumeLayout(false);
        }

		private global::System.ComponentModel.IContainer components;

		private global::OBVEVO.Domain.Procedures.RegistryOwner registryOwner = new global::OBVEVO.Domain.Procedures.RegistryOwner();

	}
}
