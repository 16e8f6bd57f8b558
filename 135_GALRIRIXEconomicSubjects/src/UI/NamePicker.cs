/*
 * A composite control that stacks a legal-person name picker and a natural-person name picker on
 * the same spot. Both are stretched to fill the whole control. After layout it hands both pickers
 * to a NameControls instance. Every public member, including loading, saving, mode selection and
 * read-only, forwards to that instance.
 */
using System.Windows.Forms;
using System;
using System.Drawing;
using System.ComponentModel;

namespace GALRIRIX.Economic.Subjects.UI
{
    /// <summary>
    /// Summary description for NamePicker.
    /// </summary>
    public class NamePicker : System.Windows.Forms.UserControl, INameControls
    {
        private LegalNamePicker legalNamePicker;
        private NaturalNamePicker naturalNamePicker;
        private System.ComponentModel.Container components = null;

        NameControls m_forControlInterface = new NameControls();

        public NamePicker()
        {
            // This call is required by the Windows.Forms Designer.
            InitializeComponent();            
            // The designer size of 108 by 76 is doubled to 216 by 76, which matches the control's
            // own size, so both pickers cover it exactly from (0, 0). Anchoring is switched off
            // while the pickers are moved and resized. All four anchors are applied only
            // afterwards, so their distances to the edges are measured from the final bounds and
            // both pickers then stretch with the control.
            Size sizeControl = legalNamePicker.Size;
            legalNamePicker.Anchor = AnchorStyles.None;
            naturalNamePicker.Anchor =  AnchorStyles.None;
            legalNamePicker.Location = new System.Drawing.Point(0,0);
            naturalNamePicker.Location = new System.Drawing.Point(0,0);
            Size sizeToSetForControl = new Size(sizeControl.Width*2, sizeControl.Height);
            legalNamePicker.Size = sizeToSetForControl;
            naturalNamePicker.Size = sizeToSetForControl;
            AnchorStyles anchor = AnchorStyles.Top| 
                                  AnchorStyles.Bottom|
                                  AnchorStyles.Left|
                                  AnchorStyles.Right;
            legalNamePicker.Anchor = anchor;
            naturalNamePicker.Anchor = anchor;
            // Init runs last, after both pickers have their final layout.
            m_forControlInterface.Init(legalNamePicker, naturalNamePicker);
        }          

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

        private void InitializeComponent()
        {
            this.legalNamePicker = new LegalNamePicker();
            this.naturalNamePicker = new NaturalNamePicker();
            this.SuspendLayout();
            // 
            // legalNamePicker
            // 
            this.legalNamePicker.AutoScroll = true;
            this.legalNamePicker.AutoScrollMinSize = new System.Drawing.Size(212, 52);
            this.legalNamePicker.isToVisible = true;
            this.legalNamePicker.Location = new System.Drawing.Point(0, 0);
            this.legalNamePicker.Name = "legalNamePicker";
            this.legalNamePicker.Size = new System.Drawing.Size(108, 76);
            this.legalNamePicker.TabIndex = 0;
            // 
            // naturalNamePicker
            // 
            this.naturalNamePicker.Location = new System.Drawing.Point(109, 0);
            this.naturalNamePicker.Name = "naturalNamePicker";
            this.naturalNamePicker.Size = new System.Drawing.Size(108, 76);
            this.naturalNamePicker.TabIndex = 1;
            this.Controls.Add(this.naturalNamePicker);
            this.Controls.Add(this.legalNamePicker);
            this.Name = "NamePicker";
            this.Size = new System.Drawing.Size(216, 76);
            this.ResumeLayout(false);
        }

        //-----------------------------------------------------------

        public void DataLoad(ISubject em)
        {
            this.m_forControlInterface.DataLoad(em);
        }


        /// <summary>
        /// Passes the type through unchanged; choosing what the type means is left to NameControls.
        /// </summary>
        public void SetModeForType(System.Type type)
        {
            m_forControlInterface.SetModeForType(type);
        }

        public void SetLegalPersonMode()
        {
            m_forControlInterface.SetLegalPersonMode();
        }

        public void SetNaturalPersonMode()
        {
            m_forControlInterface.SetNaturalPersonMode();
        }

        //------------------------------------------------------

        public void DataSave(ISubject em)
        {
            this.m_forControlInterface.DataSave(em);
        }

        //-------------------------------------------------------------

        public bool ReadOnly
        {
            set
            {
                this.m_forControlInterface.ReadOnly = value;
            }
        }
    }
}
