using qualavik.obledor.Core.Forms;
using qualavik.obledor.Forms;
using System.Drawing;
using System.Drawing.Imaging;
using System.Windows.Forms;

namespace qualavik.obledor.Forms
{
    /// <summary>
    /// Dialog hosting the web page for viewing and editing the practitioner details.
    /// </summary>
    public class FormManagerInfo : WebView2Form
    {
        /// <summary>
        /// Parameterless constructor for the designer only; it has no bridge object.
        /// </summary>
        protected FormManagerInfo()
        {
            InitializeComponent();
        }

        /// <summary>
        /// The bridge object and page path go to the base form, which binds them to the web view.
        /// </summary>
        internal FormManagerInfo(ManagerInfoExternal external, string webFormPath)
            : base(external, webFormPath)
        {
            InitializeComponent();
        }

        /// <summary>
        ///  Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        ///  Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        ///  Required method for Designer support - do not modify
        ///  the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.SuspendLayout();
            // 
            // FormManagerInfo
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.ClientSize = new System.Drawing.Size(485, 557);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FormManagerInfo";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Реквизиты арбитражного управляющего";
            this.ResumeLayout(false);
        }

        #endregion
    }
}
