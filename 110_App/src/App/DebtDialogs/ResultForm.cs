/*
 * A browser-hosted form that edits a PremiseForm model. It loads a local page and exchanges the
 * model with it as JSON through SerializeModel and LoadModel; LoadModel closes the exchange with
 * an OK result. ComVisible exposes its public members to COM.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using App.Browsing;
using App.Contracts;
using App.Resources;
using App.Views;
using Bankruptcy.Core;
using Newtonsoft.Json;

namespace App.DebtDialogs
{
    /// <summary>
    /// Форма с веб-страницей для заполнения данных помещения
    /// </summary>
    [ComVisible(true)]
    public class ResultForm : BrowserFormBase, IReminderService
    {
        private PremiseForm _model;
        private IContainer components;

        public ResultForm(PremiseForm model)
        {
            InitializeComponent();
            // Sets the new property, which hides the base method of the same name; that method is
            // called from the Load handler.
            HookContextMenu = model;
        }

        /// <summary>
        /// With no model given, an empty one is created, so the property starts non-null.
        /// </summary>
        public ResultForm() : this(new PremiseForm())
        {
        }

        private void ResultForm_Load(object sender, EventArgs e)
        {
            webBrowser.ScriptErrorsSuppressed = false;
            webBrowser.Navigate(AppPaths.PremiseFormPath());
            base.HookContextMenu();
            LogInfo(Text, Array.Empty<object>());
        }

        /// <summary>
        /// Данные помещения
        /// </summary>
        public new PremiseForm HookContextMenu
        {
            get { return _model; }
            private set { _model = value; }
        }

        public string SerializeModel()
        {
            return JsonConvert.SerializeObject(HookContextMenu);
        }

        public void LoadModel(string json)
        {
            HookContextMenu = JsonConvert.DeserializeObject<PremiseForm>(json);
            // The OK result is set only after the deserialization succeeds; JSON text of null
            // leaves the model null.
            DialogResult = DialogResult.OK;
            StartJobs();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.SuspendLayout();
            this.AutoScaleDimensions = new SizeF(96F, 96F);
            this.AutoScaleMode = AutoScaleMode.Dpi;
            this.ClientSize = new Size(705, 562);
            this.Font = new Font(StringTable.bs(), 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(204)));
            this.FormBorderStyle = FormBorderStyle.Fixed3D;
            this.Location = new Point(0, 0);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = StringTable.EXv();
            this.StartPosition = FormStartPosition.CenterParent;
            this.Text = StringTable.EXW();
            this.Load += new EventHandler(this.ResultForm_Load);
            this.ResumeLayout(false);
        }
    }
}
