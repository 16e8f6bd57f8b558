/*
 * A tiny user control showing one red-or-green glyph label that marks a value as valid or not.
 * SetValid(true) turns it lime green and drops its tooltip; SetValid(false) turns it red and shows
 * ValidationMessage as the tooltip. The message is read at call time, so set it before calling
 * SetValid(false).
 */
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Runtime.CompilerServices;
using System.Windows.Forms;

namespace AmaCore
{
    [System.Runtime.InteropServices.ComVisible(true)]
    public class ValidationIndicator : UserControl
    {
        /// <summary>
        /// Starts as an empty string; a change takes effect only on the next SetValid(false).
        /// </summary>
        public string ValidationMessage;

        // UserControl overrides dispose to clean up the component list.
        protected override void Dispose(bool disposing)
        {
            if (disposing && components is object)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        // Required by the Windows Form Designer
        private IContainer components;
        private Label _notValidLabel;
        private ToolTip _validationTips;

        public ValidationIndicator()
        {
            ValidationMessage = "";
            InitializeComponent();
        }

        // NOTE: The following procedure is required by the Windows Form Designer
        // It can be modified using the Windows Form Designer.  
        // Do not modify it using the code editor.
        [DebuggerStepThrough()]
        private void InitializeComponent()
        {
            components = new Container();
            _notValidLabel = new Label();
            _validationTips = new ToolTip(components);
            SuspendLayout();
            // 
            // lblNotValid
            // 
            NotValidLabel().Font = new Font("Wingdings 2", 8.25f, FontStyle.Bold, GraphicsUnit.Point, (byte)204);
            NotValidLabel().ForeColor = Color.Red;
            NotValidLabel().Location = new Point(0, 0);
            NotValidLabel().Name = "lblNotValid";
            NotValidLabel().Size = new Size(11, 12);
            NotValidLabel().TabIndex = 43;
            NotValidLabel().Text = "ù";
            // 
            // ctlValidation
            // 
            Controls.Add(NotValidLabel());
            Name = "ctlValidation";
            Size = new Size(11, 14);
            ResumeLayout(false);
        }

        internal virtual Label NotValidLabel()
        {
            return _notValidLabel;
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        internal virtual void NotValidLabel(Label value)
        {
            _notValidLabel = value;
        }

        internal virtual ToolTip ValidationTips()
        {
            return _validationTips;
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        internal virtual void ValidationTips(ToolTip value)
        {
            _validationTips = value;
        }

        public void SetValid(bool isValid)
        {
            if (isValid)
            {
                NotValidLabel().ForeColor = Color.LimeGreen;
                // RemoveAll clears every tooltip this ToolTip holds, which here is only the
                // label's.
                ValidationTips().RemoveAll();
            }
            else
            {
                NotValidLabel().ForeColor = Color.Red;
                ValidationTips().SetToolTip(NotValidLabel(), ValidationMessage);
            }
        }
    }
}
