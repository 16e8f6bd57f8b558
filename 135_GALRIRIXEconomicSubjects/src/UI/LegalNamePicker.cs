/*
 * A composite control that puts three caption labels ("Название:", "Сокр. название:", "Кому:") in
 * a column on the left and an embedded LegalNamePickerSimple to their right. It has no data
 * handling of its own: read-only state, the visibility of the third field, and loading and saving
 * are each passed straight to the inner control. The inner control is a public field, so callers
 * can also reach its text boxes' helper directly.
 */
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace GALRIRIX.Economic.Subjects.UI
{
    public class LegalNamePicker : System.Windows.Forms.UserControl, ILegalNameControls
    {
        private System.Windows.Forms.Label lbName;
        private System.Windows.Forms.Label lbShortName;
        private System.Windows.Forms.Label lbNameTo;
        public LegalNamePickerSimple legalNamePickerSimple;

        private System.ComponentModel.Container components = null;

        public LegalNamePicker()
        {
            // This call is required by the Windows.Forms Designer.
            InitializeComponent();           

        }

        //-------------------------------------------------------------

        public bool ReadOnly
        {
            set
            {                
                this.legalNamePickerSimple.ReadOnly = value;
            }
        }

        /// <summary>
        /// Only the inner control's third text box is shown or hidden by this; the "Кому:" label
        /// here keeps its own visibility.
        /// </summary>
        public bool isToVisible
        {
            get { return this.legalNamePickerSimple.isToVisible; }
            set { this.legalNamePickerSimple.isToVisible = value; }
        }

        public void DataLoad(ILegalPerson lp)
        {
            this.legalNamePickerSimple.DataLoad(lp);
        }

        //------------------------------------------------------

        public void DataLoad(ISubject em)
        {
            this.legalNamePickerSimple.DataLoad(em);
        }

        //-----------------------------------------------------------

        public void DataSave(ILegalPerson lp)
        {
            this.legalNamePickerSimple.DataSave(lp);
        }

        //-----------------------------------------------------------

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// The labels sit at y = 4, 28 and 52, four pixels below the inner text boxes at y = 0, 24
        /// and 48, so each caption lines up with its box. The inner control starts at x = 100 to
        /// leave room for the captions.
        /// </summary>
        private void InitializeComponent()
        {
            this.lbName = new System.Windows.Forms.Label();
            this.lbShortName = new System.Windows.Forms.Label();
            this.lbNameTo = new System.Windows.Forms.Label();
            this.legalNamePickerSimple = new GALRIRIX.Economic.Subjects.UI.LegalNamePickerSimple();

            this.SuspendLayout();
            // 
            // lbName
            // 
            this.lbName.AutoSize = true;
            this.lbName.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.lbName.Location = new System.Drawing.Point(4, 4);
            this.lbName.Name = "lblName";
            this.lbName.Size = new System.Drawing.Size(59, 16);
            this.lbName.TabIndex = 29;
            this.lbName.Text = "Название:";
            this.lbName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lbShortName
            // 
            this.lbShortName.AutoSize = true;
            this.lbShortName.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.lbShortName.Location = new System.Drawing.Point(4, 28);
            this.lbShortName.Name = "lblShortName";
            this.lbShortName.Size = new System.Drawing.Size(89, 16);
            this.lbShortName.TabIndex = 30;
            this.lbShortName.Text = "Сокр. название:";
            this.lbShortName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lbNameTo
            // 
            this.lbNameTo.AutoSize = true;
            this.lbNameTo.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.lbNameTo.Location = new System.Drawing.Point(4, 52);
            this.lbNameTo.Name = "lblNameTo";
            this.lbNameTo.Size = new System.Drawing.Size(35, 16);
            this.lbNameTo.TabIndex = 32;
            this.lbNameTo.Text = "Кому:";
            this.lbNameTo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            //
            // legalNamePickerSimple
            //
            this.legalNamePickerSimple.Anchor = (AnchorStyles.Top |
                                                AnchorStyles.Left |
                                                AnchorStyles.Right);
            this.legalNamePickerSimple.AutoScroll = true;
            this.legalNamePickerSimple.AutoScrollMinSize = new System.Drawing.Size(36, 68);
            this.legalNamePickerSimple.isToVisible = true;
            this.legalNamePickerSimple.Location = new System.Drawing.Point(100, 0);
            this.legalNamePickerSimple.Name = "legalNamePickerSimple";
            this.legalNamePickerSimple.Size = new System.Drawing.Size(36, 72);
            this.legalNamePickerSimple.TabIndex = 33;
            this.AutoScroll = true;
            this.Controls.Add(this.legalNamePickerSimple);
            this.Controls.Add(this.lbNameTo);
            this.Controls.Add(this.lbName);
            this.Controls.Add(this.lbShortName);
            this.Name = "LegalNamePicker";
            this.Size = new System.Drawing.Size(136, 72);
            this.ResumeLayout(false);
        }
    }
}
