/*
 * Empty main form whose setup only sizes the client area to 800 by 450 pixels and takes its icon,
 * name and caption from resource and string-table lookups.
 */
using System.ComponentModel;
using System.Windows.Forms;
using App.Resources;

namespace Dialogs
{
    public class MainWindow : System.Windows.Forms.Form
    {
        public MainWindow()
        {
            InitializeComponent();
        }

        private System.ComponentModel.IContainer components;

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(MainWindow));
            SuspendLayout();
            AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            ClientSize = new System.Drawing.Size(800, 450);
            Icon = ((System.Drawing.Icon)(resources.GetObject((StringTable.Nz()))));
            Name = (StringTable.CkG());
            Text = (StringTable.CkG());
            ResumeLayout(false);
        }
    }
}
