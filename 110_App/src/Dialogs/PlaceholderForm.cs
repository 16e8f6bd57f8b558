/*
 * Defines an empty 800 by 450 Windows Forms window whose only state is a component container,
 * which is created on construction and disposed along with the form.
 */
using System.ComponentModel;
using System.Windows.Forms;

namespace Dialogs
{
    public class PlaceholderForm : Form
    {
        private IContainer components;

        public PlaceholderForm()
        {
            InitializeComponent();
        }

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
            components = new Container();
            AutoScaleMode = AutoScaleMode.Font;
            ClientSize = new System.Drawing.Size(800, 450);
            Text = "DispatcherForm";
        }
    }
}
