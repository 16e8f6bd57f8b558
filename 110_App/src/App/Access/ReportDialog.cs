/*
 * A modal WinForms dialog that shows an IItemCollection in a ChoicePanel, with OK, Cancel and
 * Print buttons. Data comes in through the data constructor or one of the SetData overloads. Each
 * of them stores the collection in the report field and then binds it to the panel. The
 * parameterless constructor only builds the controls, so report stays null until SetData runs. The
 * selected state lives only in the panel: Settings reads it from there and writes it there. Print
 * is passed on to the panel's OpenMergeDialog.
 */
using System;
using System.Drawing;
using System.Resources;
using System.Windows.Forms;
using App.Adapters2;
using App.Resources;

namespace App.Access
{
    public class ReportDialog : System.Windows.Forms.Form
    {
        protected System.Windows.Forms.Button okButton;
        protected ChoicePanel reportView;
        protected System.Windows.Forms.Button printButton;
        protected System.Windows.Forms.Button cancelButton;
        protected IItemCollection report;

        /// <summary>
        /// Reads the state from the panel on each call, because the dialog keeps no copy of its
        /// own.
        /// </summary>
        [System.Runtime.CompilerServices.SpecialName]
        public ItemKind Settings()
        {
            return this.reportView.GetSelectedState();
        }

        /// <summary>
        /// Passes the value straight to the panel, which is the same call InitializeComponents uses
        /// to set the first state.
        /// </summary>
        [System.Runtime.CompilerServices.SpecialName]
        public void Settings(ItemKind value)
        {
            this.reportView.A(value);
        }

        /// <summary>
        /// Calls into the bound collection, so it needs report to be set first. After the
        /// parameterless constructor alone, report is null and this throws NullReferenceException.
        /// </summary>
        [System.Runtime.CompilerServices.SpecialName]
        public object ReportData()
        {
            return this.report.Right();
        }

        /// <summary>
        /// InitializeComponents must run before BindItem because reportView is only created there;
        /// swapping the two lines would dereference a null panel.
        /// </summary>
        public ReportDialog(IItemCollection fr_data)
        {
            this.report = fr_data;
            this.InitializeComponents();
            this.reportView.BindItem(this.report);
        }

        /// <summary>
        /// Builds the controls without binding anything, so the panel stays empty until a SetData
        /// overload is called.
        /// </summary>
        public ReportDialog() : base()
        {
            this.InitializeComponents();
        }

        public void SetData(IItemCollection fr_data)
        {
            this.report = fr_data;
            this.reportView.BindItem(this.report);
        }

        /// <summary>
        /// The set's State is applied to the panel before the set is bound, so the binding happens
        /// with the panel already in that state.
        /// </summary>
        public void SetData(StatefulRuleSet fr_data)
        {
            this.report = fr_data;
            this.Settings(fr_data.State);
            this.reportView.BindItem(this.report);
        }

        /// <summary>
        /// Обновляет внешний вид окна и его данные
        /// </summary>
        public new void Refresh()
        {
            // Declared with new, so it hides Form.Refresh. A call made through a Control or Form
            // reference runs the base Refresh, not this reset.
            reportView.ResetView();
        }

        /// <summary>
        /// Only forwards to the base, since this form creates no components container of its own to
        /// release.
        /// </summary>
        protected override void Dispose(System.Boolean disposing)
        {
            base.Dispose(disposing);
        }

        /// <summary>
        /// Creates and lays out the four controls between SuspendLayout and ResumeLayout(false), so
        /// layout is calculated once at the end. The panel fills the top 536x368 of the 536x406
        /// client area. The buttons sit in a 24-pixel-high row at y=374, which leaves 8 pixels
        /// below them.
        /// </summary>
        protected void InitializeComponents()
        {
            System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(ReportDialog));
            okButton = new System.Windows.Forms.Button();
            cancelButton = new System.Windows.Forms.Button();
            reportView = new ChoicePanel();
            printButton = new System.Windows.Forms.Button();
            SuspendLayout();
            // 
            // okButton
            // 
            okButton.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right;
            // With this DialogResult, a click closes a modal dialog and returns OK without any
            // handler; AcceptButton also maps the Enter key to it.
            okButton.DialogResult = System.Windows.Forms.DialogResult.OK;
            okButton.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            okButton.Location = new System.Drawing.Point(360, 374);
            okButton.Name = StringTable.CachedString864();
            okButton.Size = new System.Drawing.Size(80, 24);
            okButton.TabIndex = 0;
            okButton.Text = StringTable.CachedString865();
            // 
            // cancelButton
            // 
            cancelButton.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right;
            cancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            cancelButton.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            // 360 + 80 + 8 = 448 leaves an 8-pixel gap after OK, and 448 + 80 = 528 leaves 8
            // pixels to the right edge at 536.
            cancelButton.Location = new System.Drawing.Point(448, 374);
            cancelButton.Name = StringTable.bV();
            cancelButton.Size = new System.Drawing.Size(80, 24);
            cancelButton.TabIndex = 1;
            cancelButton.Text = StringTable.CachedString792();
            // 
            // reportView
            // 
            reportView.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            reportView.AutoScroll = true;
            // Scrollbars appear once the panel becomes smaller than 392x288, for example at the
            // 400x360 minimum form size.
            reportView.AutoScrollMinSize = new System.Drawing.Size(392, 288);
            reportView.A(ItemKind.A);
            reportView.Location = new System.Drawing.Point(0, 0);
            reportView.Name = StringTable.BuL();
            reportView.Size = new System.Drawing.Size(536, 368);
            reportView.TabIndex = 0;
            // 
            // printButton
            // 
            printButton.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left;
            printButton.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            printButton.Location = new System.Drawing.Point(8, 374);
            printButton.Name = StringTable.Bul();
            printButton.Size = new System.Drawing.Size(80, 24);
            printButton.TabIndex = 2;
            printButton.Text = StringTable.BuM();
            // Print has no DialogResult, so clicking it runs only OnPrintClick and leaves the
            // dialog open.
            printButton.Click += new System.EventHandler(this.OnPrintClick);
            // 
            // ReportDialog
            // 
            AcceptButton = okButton;
            AutoScaleBaseSize = new System.Drawing.Size(5, 13);
            CancelButton = cancelButton;
            ClientSize = new System.Drawing.Size(536, 406);
            Controls.Add(printButton);
            Controls.Add(reportView);
            Controls.Add(cancelButton);
            Controls.Add(okButton);
            Icon = ((System.Drawing.Icon)(resources.GetObject(StringTable.Nz())));
            // Lets the form see key events before the focused control does.
            KeyPreview = true;
            MinimumSize = new System.Drawing.Size(400, 360);
            Name = StringTable.Bum();
            ShowInTaskbar = false;
            SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show;
            StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            Text = StringTable.BuN();
            ResumeLayout(false);
        }

        private void OnPrintClick(System.Object sender, System.EventArgs e)
        {
            reportView.OpenMergeDialog();
        }
    }
}
