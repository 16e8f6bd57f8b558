/*
 * Windows Forms dialog that hosts the WPF SyncCourt control in an ElementHost filling a fixed-size
 * window. The private constructor forces creation through Create. Create builds the control tree
 * first and then sets a SyncCourtVM as DataContext, passing the form itself so the view model can
 * close it.
 */
using System.ComponentModel;
using System.Data;
using System.Windows.Forms.Integration;
using GARTARO.Data.CS.CourtContact.CourtSync.ViewModel;

namespace GARTARO.Data.CS.CourtContact.CourtSync.Forms
{
    public class SyncCourtForm : System.Windows.Forms.Form
    {
        private IContainer _components;

        private ElementHost _hostElement;
        private SyncCourt _syncCourt;
        private SyncCourtForm()
        {
            InitializeComponent();
        }

        /// <summary>
        /// The connection and URL go straight to the view model, whose constructor reads the
        /// database and queries the service, so Create returns only after that first comparison is
        /// built.
        /// </summary>
        public static SyncCourtForm Create(IDbConnection connection, string rrasUrl)
        {
            var userControlForm = new SyncCourtForm();
            userControlForm._syncCourt.DataContext = new SyncCourtVM(userControlForm, connection, rrasUrl);
            return userControlForm;
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (_components != null))
            {
                _components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this._hostElement = new ElementHost();
            this._syncCourt = new SyncCourt();
            this.SuspendLayout();
            // 
            // _hostElement
            // 
            this._hostElement.AutoSize = true;
            this._hostElement.Dock = System.Windows.Forms.DockStyle.Fill;
            this._hostElement.Location = new System.Drawing.Point(0, 0);
            this._hostElement.Name = "elementHost";
            this._hostElement.Size = new System.Drawing.Size(624, 418);
            this._hostElement.TabIndex = 0;
            this._hostElement.Text = "elementHost";
            this._hostElement.Child = this._syncCourt;
            // 
            // SyncCourtForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.ClientSize = new System.Drawing.Size(624, 418);
            this.Controls.Add(this._hostElement);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "SyncCourtForm";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Обновление данных по арбитражным судам";
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
